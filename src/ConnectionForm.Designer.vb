Imports System.Windows.Forms

Partial Class ConnectionForm
    Inherits gFormPanel

    Private WithEvents tbHost As gTextBox
    Private WithEvents resetButton As gButton
End Class
