' Tests set process-wide state such as ARCIMS_IMAGE_DIR, so they run one at a time to keep each
' report in its own folder; the layout checks read EX_CalcPageSize's image entries for each
' orientation and page size.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PageLayoutTests

    ' Each image entry reads "name^path^width$height^LT^5^x$y"; the path part is left out here.
    Private Shared Function Layout(ByVal orientation As String, ByVal size As String) As String()
        Dim control As New WCConfig()
        control.Output_Directory = "out"
        ' For example, "Overview Map^<path>^155$130^LT^5^15$65" becomes "Overview
        ' Map^155$130^LT^5^15$65".
        Return control.EX_CalcPageSize(orientation, size).Split("|"c).
            Select(Function(entry) String.Join("^", entry.Split("^"c).Where(Function(part, i) i <> 1))).ToArray()
    End Function

    <Fact>
    Public Sub LetterPortraitPutsOverviewAndLegendSideBySideAboveTheMap()
        Assert.Equal({"Overview Map^155$130^LT^5^15$65", "Legend^380$130^LT^5^195$65", "Map Display^560$480^LT^5^15$245"},
                     Layout("0", "1"))
    End Sub

    ''' <summary>
    ''' Each listed case keeps the overview at 155x130 at 15,65, but puts the legend below it at
    ''' 15,240 and the map to its right at 185,65, unlike letter portrait.
    ''' </summary>
    <Theory>
    <InlineData("1", "2", "Legend^155$480^LT^5^15$240", "Map Display^1000$655^LT^5^185$65")>
    <InlineData("0", "3", "Legend^155$1800^LT^5^15$240", "Map Display^1504$2455^LT^5^185$65")>
    <InlineData("1", "3", "Legend^155$1329^LT^5^15$240", "Map Display^2368$1504^LT^5^185$65")>
    <InlineData("1", "7", "Legend^155$300^LT^5^15$240", "Map Display^580$475^LT^5^185$65")>
    Public Sub EachSizeAndOrientationHasItsOwnLayout(ByVal orientation As String, ByVal size As String, ByVal legend As String, ByVal map As String)
        Assert.Equal({"Overview Map^155$130^LT^5^15$65", legend, map}, Layout(orientation, size))
    End Sub

    <Fact>
    Public Sub ASizeThatIsNotANumberGivesNothing()
        Assert.Null(New WCConfig().EX_CalcPageSize("0", "letter"))
    End Sub

End Class
