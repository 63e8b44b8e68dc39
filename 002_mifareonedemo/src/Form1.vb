''' <summary>
''' Drives a card reader on a serial port from form buttons, with status and errors shown in
''' lbl_Info. The connect handler opens the port, or closes it if already open, and keeps the
''' comOpen flag that the request handler checks. The request handler finds a card, runs
''' anticollision and selects it by its serial. The read and write handlers each parse a
''' twelve-character hex key, authenticate the chosen block and then read or write it in hex. Every
''' library call here targets device 0.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Set to 0 at the start of each handler and passed as the device argument to the library
    ''' calls.
    ''' </summary>
    Public intDevice As Integer

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        '初始化控件值
        For i = 1 To 9
            cboCOM.Items.Add("COM" & i)
        Next

        cboBAUD.Items.Add("9600")
        cboBAUD.Items.Add("19200")
        cboBAUD.Items.Add("38400")
        cboBAUD.Items.Add("115200")

        For i = 0 To 255
            cboBlockNo.Items.Add(CStr(i))
        Next

        ' Index 1 selects COM2 and 19200. Block items are added in order from 0, so a block's
        ' index equals its number.
        cboCOM.SelectedIndex = 1
        cboBAUD.SelectedIndex = 1
        cboBlockNo.SelectedIndex = 4  '缺省数据区在第4块

    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Dim st As Integer
        Dim port, baud As Integer

        intDevice = 0
        port = cboCOM.SelectedIndex + 1

        ' Integer Nothing is 0, so this is true only when SelectedIndex is -1 (nothing selected).
        If port = Nothing Then
            lbl_Info.Text = "请选择串口"
            Exit Sub
        End If

        baud = CInt(cboBAUD.Text)

        If baud = Nothing Then
            lbl_Info.Text = "请选择串口"
            Exit Sub
        End If
        
        'COM已经打开，关闭COM
        If comOpen = 1 Then
            st = rf_ClosePort()
            comOpen = 0
            Exit Sub
        End If

        '设置波特率
        st = rf_init_com(intDevice, port, baud)

        ' A nonzero status means failure. comOpen stays 0, so the request handler refuses to run.
        If st <> 0 Then
            lbl_Info.Text = "串口打开失败"
            comOpen = 0
            Exit Sub
        End If

        lbl_Info.Text = "串口打开成功"
        comOpen = 1

    End Sub

    Private Sub btnRequest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRequest.Click
        Dim st As Integer
        Dim i As Integer
        Dim strSN As String
        Dim bufSN(100) As Byte
        Dim lenSN As Byte
        Dim tagtype As Short

        intDevice = 0
        
        If comOpen <> 1 Then
            lbl_Info.Text = "串口打开失败，请重新打开串口"
            Exit Sub
        End If

        '寻卡
        st = rf_request(intDevice, 82, tagtype)

        If st <> 0 Then
            lbl_Info.Text = "寻卡失败"
            Exit Sub
        End If
        
        '防冲突
        st = rf_anticoll(intDevice, 4, bufSN(0), lenSN)
        If st <> 0 Then
            lbl_Info.Text = "防冲突失败"
            Exit Sub
        End If

        strSN = ""

        ' Pads each byte to two hex digits, e.g. 10 gives Hex "A", then "00A", then "0A".
        For i = 0 To lenSN - 1
            strSN = strSN & Microsoft.VisualBasic.Right("00" & Hex(bufSN(i)), 2)
        Next i

        txtSN.Text = strSN

        '选卡
        st = rf_select(intDevice, bufSN(0), 4, lenSN)
        If st <> 0 Then
            lbl_Info.Text = "选卡失败"
            Exit Sub
        End If
        
        lbl_Info.Text = "选卡成功"

    End Sub

    Private Sub btnReadBlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadBlock.Click
        Dim st As Integer
        Dim key_type As Byte
        Dim strKEY As String
        Dim i, block_no As Integer
        Dim key(200), data(200) As Byte
        Dim n, m As Byte

        intDevice = 0

        strKEY = Trim(txtKey.Text)  '从KEY输入框获取密钥

        If Len(strKEY) <> 12 Then
            lbl_Info.Text = "密钥长度不正确"
            txtKey.Focus()
            Exit Sub
        End If

        '密钥保存到缓冲区
        For i = 0 To 5
            ' Takes hex pairs at positions 1, 3 … 11, e.g. "FF" becomes Val("&HFF") = 255.
            key(i) = Val("&H" + Mid(strKEY, i * 2 + 1, 2))
        Next i

        '获取块序号
        block_no = cboBlockNo.SelectedIndex

        ' SelectedIndex is -1 when no block is chosen.
        If block_no = -1 Then
            lbl_Info.Text = "请选择块"
            Exit Sub
        End If

        '判断密钥验证，KEY A
        If optKeyA.Checked = True Then
            key_type = 96
        End If

        If optKeyB.Checked = True Then
            key_type = 97
        End If

        ' The Byte holds any block index from 0 to 255.
        n = block_no

        '密钥验证
        st = rf_M1_authentication2(intDevice, key_type, n, key(0))
        
        If st <> 0 Then
            lbl_Info.Text = "密钥认证失败"
            Exit Sub
        End If

        '读卡
        st = rf_M1_read(intDevice, n, data(0), m)

        If st <> 0 Then
            lbl_Info.Text = "读卡失败"
            Exit Sub
        End If

        strKEY = ""

        ' m is the byte count returned by the read, and each byte is shown as two hex digits.
        For i = 0 To m - 1
            strKEY = strKEY & Microsoft.VisualBasic.Right("00" & Hex(data(i)), 2)
        Next i

        txtData.Text = strKEY
        lbl_Info.Text = "读卡成功"

    End Sub

    Private Sub btnWriteBlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteBlock.Click
        Dim st As Integer
        Dim key_type As Byte
        Dim strKEY As String
        Dim i, block_no As Integer
        Dim key(200), data(200) As Byte
        Dim n As Byte

        intDevice = 0

        strKEY = Trim(txtKey.Text)  '从KEY输入框获取密钥

        If Len(strKEY) <> 12 Then
            lbl_Info.Text = "密钥长度不正确"
            txtKey.Focus()
            Exit Sub
        End If

        For i = 0 To 5
            key(i) = Val("&H" + Mid(strKEY, i * 2 + 1, 2))
        Next i

        block_no = cboBlockNo.SelectedIndex

        If block_no = -1 Then
            lbl_Info.Text = "请选择块号"
            Exit Sub
        End If

        If optKeyA.Checked = True Then
            key_type = 96
        End If

        If optKeyB.Checked = True Then
            key_type = 97
        End If

        strKEY = Trim(txtData.Text) '获取写入数据

        ' One block is 16 bytes, written as 32 hex characters that are parsed in pairs, as with
        ' the key.
        If Len(strKEY) <> 32 Then
            lbl_Info.Text = "数据长度不正确"
            txtData.Focus()
            Exit Sub
        End If

        For i = 0 To 15
            data(i) = Val("&H" + Mid(strKEY, i * 2 + 1, 2))
        Next i

        '密钥认证
        n = block_no

        ' Each write authenticates on its own and does not rely on an earlier read.
        st = rf_M1_authentication2(intDevice, key_type, n, key(0))
        
        If st <> 0 Then
            lbl_Info.Text = "密钥认证失败"
            Exit Sub
        End If

        '写块
        st = rf_M1_write(intDevice, n, data(0))

        If st <> 0 Then
            lbl_Info.Text = "写块失败"
            Exit Sub
        End If

        lbl_Info.Text = "写块成功"

    End Sub

    Private Sub btnHalt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHalt.Click
        Dim st As Integer
        ' Passes device 0 directly and does not check comOpen first.
        st = rf_halt(0)
        If st <> 0 Then
            lbl_Info.Text = "卡休眠失败"
        Else
            lbl_Info.Text = "卡休眠成功"
        End If

    End Sub
End Class
