''' <summary>
''' Appends the given text and a line break to the TBLogg text box on the default Form1 instance.
''' </summary>
Public Class Functions
    Public Sub Print(ByVal str As String)
        Form1.TBLogg.Text = Form1.TBLogg.Text & str & vbNewLine
    End Sub

End Class
