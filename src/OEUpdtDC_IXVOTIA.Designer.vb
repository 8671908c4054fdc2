<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class OEUpdtDC_IXVOTIA
    Friend WithEvents cmdDel As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        txtMessage = New ToolStripStatusLabel
        TabControl1 = New TabControl With {.Dock = DockStyle.Fill}
        TabPage1 = New TabPage With {.Text = "Document"}
        brancode = New TextBox
        vochtype = New TextBox
        vochno = New TextBox
        vochdate = New DateTimePicker
        sinvtype = New TextBox
        sinvno = New TextBox
        cmdDel = New Button With {.Text = "Delete", .Location = New Point(120, 200)}
        Dim fields() As Control = {brancode, vochtype, vochno, vochdate, sinvtype, sinvno}
        Dim captions() As String = {"Branch", "Voucher Type", "Voucher No", "Voucher Date", "Invoice Type", "Invoice No"}
        For i As Integer = 0 To fields.Length - 1
            fields(i).SetBounds(120, 15 + 30 * i, 150, 20)
            TabPage1.Controls.Add(New Label With {.Text = captions(i), .Location = New Point(12, 18 + 30 * i)})
            TabPage1.Controls.Add(fields(i))
        Next
        TabPage1.Controls.Add(cmdDel)
        TabControl1.TabPages.Add(TabPage1)
        Controls.Add(TabControl1)
        Dim status As New StatusStrip
        status.Items.Add(txtMessage)
        Controls.Add(status)
        ClientSize = New Size(320, 290)
        Text = "Cancel Delivery Document"
    End Sub
End Class
