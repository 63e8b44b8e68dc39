Imports System.Windows.Forms
Imports mifare_one_demo
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the real Form1, created and shown as the program does, against the reader stand-in,
''' which keeps its card for the whole test run.
''' </summary>
Public Class Form1Tests

    ''' <summary>The port stays open from one test to the next: Connect closes it first.</summary>
    Private Shared Function ShowForm() As Form1
        Dim form As New Form1()
        form.Show()
        ' Clicking Connect when comOpen is 1 lets each test's own first Connect start from the
        ' same state, whatever ran before. This relies on tests running one at a time.
        If comOpen = 1 Then
            form.btnConnect.PerformClick()
        End If
        Return form
    End Function

    ''' <summary>
    ''' The status label is the only result checked after each click, so every step asserts its
    ''' exact message.
    ''' </summary>
    Private Shared Sub Click(ByVal form As Form1, ByVal button As Button, ByVal expected As String)
        button.PerformClick()
        Assert.Equal(expected, form.lbl_Info.Text)
    End Sub

    Private Shared Sub ConnectAndFindCard(ByVal form As Form1)
        Click(form, form.btnConnect, "串口打开成功")
        Click(form, form.btnRequest, "选卡成功")
        ' The serial number should stay the same in every test.
        Assert.Equal("8E3B5C12", form.txtSN.Text)
    End Sub

    <Fact>
    Public Sub LoadsPortsBaudRatesAndBlocksWithCom2Baud19200AndBlock4Selected()
        Using form = ShowForm()
            ' The test checks only the count and the last entry, "COM9" at index 8, not the other
            ' port names.
            Assert.Equal(9, form.cboCOM.Items.Count)
            Assert.Equal("COM9", form.cboCOM.Items(8))
            Assert.Equal(New Object() {"9600", "19200", "38400", "115200"}, form.cboBAUD.Items.Cast(Of Object)().ToArray())
            ' 256 entries cover block indices 0 to 255.
            Assert.Equal(256, form.cboBlockNo.Items.Count)
            Assert.Equal("COM2", form.cboCOM.Text)
            Assert.Equal("19200", form.cboBAUD.Text)
            Assert.Equal("4", form.cboBlockNo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub WithNoPortAsksForAPortAndThenToReopenBeforeFindingACard()
        Using form = ShowForm()
            ' Clearing the selection makes Connect fail before any port opens. Request then
            ' reports that the port is not open instead of looking for a card.
            form.cboCOM.SelectedIndex = -1
            Click(form, form.btnConnect, "请选择串口")
            Click(form, form.btnRequest, "串口打开失败，请重新打开串口")
        End Using
    End Sub

    <Fact>
    Public Sub ReadsABlockWithKeyA()
        Using form = ShowForm()
            ConnectAndFindCard(form)
            form.cboBlockNo.SelectedIndex = 0
            ' In the expected data for block 0, the first eight hex digits match the card serial.
            Click(form, form.btnReadBlock, "读卡成功")
            Assert.Equal("8E3B5C12FB0804000000000000000000", form.txtData.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RefusesAKeyOfWrongLengthAndAWrongKey()
        Using form = ShowForm()
            ConnectAndFindCard(form)
            ' Eight hex digits are refused on length alone. The twelve-digit key below passes that
            ' check and fails only at authentication.
            form.txtKey.Text = "FFFFFFFF"
            Click(form, form.btnReadBlock, "密钥长度不正确")
            form.txtKey.Text = "FFFFFFFFFFFE"
            Click(form, form.btnReadBlock, "密钥认证失败")
        End Using
    End Sub

    <Fact>
    Public Sub WritesABlockWithKeyBThatReadsBackWithKeyA()
        Using form = ShowForm()
            ConnectAndFindCard(form)
            ' The block is written with key B and read back with key A, so both keys must open the
            ' same block.
            form.cboBlockNo.SelectedIndex = 9
            form.optKeyB.Checked = True
            form.txtData.Text = "00112233445566778899AABBCCDDEEFF"
            Click(form, form.btnWriteBlock, "写块成功")
            ' Clearing the data box first means the later assertion can only pass if the read
            ' fills it again.
            form.txtData.Text = ""
            form.optKeyA.Checked = True
            Click(form, form.btnReadBlock, "读卡成功")
            Assert.Equal("00112233445566778899AABBCCDDEEFF", form.txtData.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RefusesDataOfWrongLength()
        Using form = ShowForm()
            ConnectAndFindCard(form)
            ' Ten hex digits fall short of the 32 that a full block holds.
            form.txtData.Text = "0011223344"
            Click(form, form.btnWriteBlock, "数据长度不正确")
        End Using
    End Sub

    <Fact>
    Public Sub HaltsTheCardAndFindsItAgain()
        Using form = ShowForm()
            ConnectAndFindCard(form)
            Click(form, form.btnHalt, "卡休眠成功")
            ' Clearing the serial box means the next Request must fill it again after the card
            ' leaves halt.
            form.txtSN.Text = ""
            Click(form, form.btnRequest, "选卡成功")
            Assert.Equal("8E3B5C12", form.txtSN.Text)
        End Using
    End Sub

End Class
