Imports System.Windows.Forms
Imports LanUnit
Imports Xunit

' The tests open forms on one display: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests

    ''' <summary>
    ''' Runs Form1's Test job, with "0x5A" as its Parameter, against a stand-in unit that
    ''' answers the given product code, and returns what the label shows.
    ''' </summary>
    Private Shared Function RunTest(ByVal productCode As String) As String
        Dim unit As New LanUnitServer(0, productCode)
        unit.Start()
        Dim form As New Form1()
        Try
            form.Show()
            form.Controls("IPPC").Text = "127.0.0.1"
            form.Controls("PORTPC").Text = unit.Port.ToString()
            form.Controls("WVAL").Text = "0x5A"
            CType(form.Controls("BTNPC"), Button).PerformClick()
            Return form.Controls("Label").Text
        Finally
            form.Close()
            unit.Stop()
        End Try
    End Function

    <Fact>
    Public Sub TestWritesThenReadsAnIns8Unit()
        Assert.Equal("Product-type: TLAN-INS8/8" & vbCrLf &
                     """write 0x5A"" : OK" & vbCrLf & vbCrLf &
                     """read"" : 0x5A" & vbCrLf, RunTest("0001"))
    End Sub

    <Theory>
    <InlineData("0002", "Product-type: TLAN-INS16I" & vbCrLf & """read"" : 0x00" & vbCrLf)>
    <InlineData("0003", "Product-type: TLAN-INS16O" & vbCrLf & """write 0x5A"" : OK" & vbCrLf & vbCrLf)>
    <InlineData("0004", "Unknown device" & vbCrLf)>
    Public Sub TestTakesTheBranchOfTheProductCode(ByVal productCode As String, ByVal shown As String)
        Assert.Equal(shown, RunTest(productCode))
    End Sub

End Class
