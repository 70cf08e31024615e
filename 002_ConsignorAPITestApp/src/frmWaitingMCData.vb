''' <summary>
''' Class whose constructor does nothing but call InitializeComponent to set up its components.
''' </summary>
Public Class frmWaitingMCData

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
