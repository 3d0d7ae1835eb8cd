''' <summary>
''' Shows a ProgressBarPicBox at 65 filling a 400 by 40 window. Its middle label gives the
''' percentage, and both side labels are enabled with text.
''' </summary>
Module Program
    Sub Main()
        Dim Bar As New ProgressBarPicBox With {.Dock = DockStyle.Fill, .Value = 65}
        Bar.Text1.Text = CInt(Bar.Percentage * 100) & " %"
        Bar.Text2.Enable = True
        Bar.Text2.Text = "Copying"
        Bar.Text3.Enable = True
        Bar.Text3.Text = "13 of 20 files"
        Dim Host As New Form With {.Text = "ProgressBarPicBox", .ClientSize = New Size(400, 40)}
        Host.Controls.Add(Bar)
        Application.Run(Host)
    End Sub
End Module
