''' <summary>
''' Each test writes its own site folder, with FAST_DB/DATAS.XML and XML/TRANSLATIONS_FRA.XML, and
''' deletes it afterwards.
''' </summary>
Public Class XMLFASTDBTests
    Implements IDisposable

    ''' <summary>
    ''' Each record has a distinct email, GSM and fax, so one value picks out one record, and its
    ''' stop flags all start as False.
    ''' </summary>
    Private Shared ReadOnly sFirst As String = Record("a@x.fr", "0601", "0101")
    Private Shared ReadOnly sOther As String = Record("b@x.fr", "0602", "0102")
    ''' <summary>
    ''' sFirst appears twice with sOther between, so the tests can tell removing or flagging only
    ''' the first match apart from touching every match.
    ''' </summary>
    Private Shared ReadOnly sDatas As String = "<DATAS>" & sFirst & sOther & sFirst & "</DATAS>"
    ''' <summary>
    ''' A new GUID folder under the temp path per instance, so each test's file writes stay apart
    ''' from other tests' files.
    ''' </summary>
    Private ReadOnly sPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    Public Sub New()
        Directory.CreateDirectory(sPath & "/FAST_DB")
        Directory.CreateDirectory(sPath & "/XML")
        File.WriteAllText(sPath & "/FAST_DB/DATAS.XML", sDatas)
        File.WriteAllText(sPath & "/XML/TRANSLATIONS_FRA.XML", "<TRANSLATIONS>" &
            "<RECORD><TRA_INDEX>1</TRA_INDEX><TRA_TEXTE>Bonjour</TRA_TEXTE></RECORD>" &
            "<RECORD><TRA_INDEX>2</TRA_INDEX><TRA_TEXTE>Au revoir</TRA_TEXTE></RECORD></TRANSLATIONS>")
    End Sub

    ''' <summary>
    ''' Recursive delete removes the whole site folder that the constructor built.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(sPath, True)
    End Sub

    Private Shared Function Record(ByVal _sEmail As String, ByVal _sGSM As String, ByVal _sFax As String) As String
        Return "<RECORD><DAT_EMAIL>" & _sEmail & "</DAT_EMAIL><DAT_EMAILISSTOP>False</DAT_EMAILISSTOP>" &
            "<DAT_GSM>" & _sGSM & "</DAT_GSM><DAT_SMSISSTOP>False</DAT_SMSISSTOP>" &
            "<DAT_FAX>" & _sFax & "</DAT_FAX><DAT_FAXISSTOP>False</DAT_FAXISSTOP></RECORD>"
    End Function

    Private Function LoadDatas() As XmlElement
        Dim oXmlDoc As New XmlDocument()
        oXmlDoc.Load(sPath & "/FAST_DB/DATAS.XML")
        Return oXmlDoc.DocumentElement
    End Function

    ''' <summary>
    ''' Looks up the shared method by its exact name and calls it with no target, passing the site
    ''' folder and the value; the Object result becomes a Boolean.
    ''' </summary>
    Private Function RunJob(ByVal _sJob As String, ByVal _sValue As String) As Boolean
        Return GetType(XMLFASTDB).GetMethod(_sJob).Invoke(Nothing, New Object() {sPath, _sValue})
    End Function

    <Theory>
    <InlineData("XMLDELETEBYEMAIL", "a@x.fr")>
    <InlineData("XMLDELETEBYGSM", "0601")>
    <InlineData("XMLDELETEBYFAX", "0101")>
    Public Sub Delete_RemovesTheFirstRecordHoldingTheValue(ByVal _sJob As String, ByVal _sValue As String)
        Assert.True(RunJob(_sJob, _sValue))
        ' The first copy of sFirst is gone while sOther and the trailing copy remain, in their
        ' original order.
        Assert.Equal("<DATAS>" & sOther & sFirst & "</DATAS>", LoadDatas().OuterXml)
    End Sub

    <Theory>
    <InlineData("XMLUPDATEBYEMAIL", "a@x.fr", "DAT_EMAILISSTOP")>
    <InlineData("XMLUPDATEBYGSM", "0601", "DAT_SMSISSTOP")>
    <InlineData("XMLUPDATEBYFAX", "0101", "DAT_FAXISSTOP")>
    Public Sub Update_SetsTheStopFlagOfTheFirstMatch(ByVal _sJob As String, ByVal _sValue As String, ByVal _sFlag As String)
        Assert.True(RunJob(_sJob, _sValue))
        Dim oDatas As XmlElement = LoadDatas()
        Dim oFirst As XmlNode = oDatas.FirstChild
        Assert.Equal("True", oFirst(_sFlag).InnerText)
        ' Putting the flag back to False lets the next line prove nothing else changed, including
        ' the duplicate record's flag.
        oFirst(_sFlag).InnerText = "False"
        Assert.Equal(sDatas, oDatas.OuterXml)
    End Sub

    <Theory>
    <InlineData("XMLDELETEBYEMAIL")>
    <InlineData("XMLDELETEBYGSM")>
    <InlineData("XMLDELETEBYFAX")>
    <InlineData("XMLUPDATEBYEMAIL")>
    <InlineData("XMLUPDATEBYGSM")>
    <InlineData("XMLUPDATEBYFAX")>
    Public Sub UnknownValue_ReturnsFalseAndLeavesTheRecords(ByVal _sJob As String)
        ' No record holds this value, so the job must report False and leave the file
        ' byte-for-byte as the constructor wrote it.
        Assert.False(RunJob(_sJob, "nobody"))
        Assert.Equal(sDatas, LoadDatas().OuterXml)
    End Sub

    <Fact>
    Public Sub MissingDatas_Throws()
        ' The XML folder has no FAST_DB subfolder, so loading DATAS.XML fails; ThrowsAny accepts
        ' any IOException subtype.
        Assert.ThrowsAny(Of IOException)(Function() XMLFASTDB.XMLDELETEBYEMAIL(sPath & "/XML", "a@x.fr"))
    End Sub

    <Theory>
    <InlineData("fr-FR", "FRA")>
    <InlineData("en-DE", "DEU")>
    <InlineData("xx-XX", "GBR")>
    Public Sub getLangFromCulture_GivesTheFirstCodeFoundOrGBR(ByVal _sCulture As String, ByVal _sLang As String)
        Assert.Equal(_sLang, XMLFASTDB.getLangFromCulture(_sCulture))
    End Sub

    <Fact>
    Public Sub Translation_ReadsTheTextOfTheIndex()
        Assert.Equal("Au revoir", XMLFASTDB.XMLGETTRANSLATION(sPath, "FRA", 2))
    End Sub

    <Fact>
    Public Sub Translation_UnknownIndex_GivesEmpty()
        ' Index 3 has no record in TRANSLATIONS_FRA.XML, so the lookup yields an empty string.
        Assert.Equal("", XMLFASTDB.XMLGETTRANSLATION(sPath, "FRA", 3))
    End Sub

End Class
