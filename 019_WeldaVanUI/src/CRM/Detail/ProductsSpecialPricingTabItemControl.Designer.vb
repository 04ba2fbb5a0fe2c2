Namespace CRM.Detail
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProductsSpecialPricingTabItemControl
    Inherits DetailTabPageReportControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing Then
                _spDetail = Nothing
                If _quotelne IsNot Nothing Then
                    _quotelne.Dispose()
                    _quotelne = Nothing
                End If
                If _app IsNot Nothing Then
                    _app.Dispose()
                    _app = Nothing
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ProductsSpecialPricingTabItemControl
        '
        Me.rvMain.Size = New System.Drawing.Size(493, 169)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "ProductsSpecialPricingTabItemControl"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
