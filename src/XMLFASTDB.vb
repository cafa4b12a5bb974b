' Reads and edits an XML contact store kept at FAST_DB/DATAS.XML under a caller-supplied base
' folder, where each RECORD element holds contact fields and per-channel stop flags. The delete
' and update methods share one scan: load the whole file, walk the RECORD elements in document
' order, find the first record whose email, GSM or fax element matches, act on that record and
' save. Every call reloads the file, so no state is kept between calls. The two remaining methods
' map a culture string to a three-letter language code and use that code to pick a translation
' file to read.
Imports System.Xml
Public Class XMLFASTDB
    ''' <summary>
    ''' Deletes the first RECORD whose DAT_EMAIL text equals _sEmail exactly (ordinal and
    ''' case-sensitive), and returns True only when a record was removed.
    ''' </summary>
    Public Shared Function XMLDELETEBYEMAIL(ByVal _sPath As String, ByVal _sEmail As String) As Boolean
        Dim bReturn As Boolean = False
        Dim oXmlDoc As New XmlDocument()
        ' The file is loaded whole on every call, so a missing or malformed file throws from here
        ' before anything is changed.
        oXmlDoc.Load(_sPath & "/FAST_DB/DATAS.XML")
        Dim oNodesLst As XmlNodeList = oXmlDoc.GetElementsByTagName("RECORD")

        For Each oRecord As XmlNode In oNodesLst
            Dim bIsOk As Boolean = False
            For Each oNode As XmlNode In oRecord.ChildNodes
                ' The flag is set only when DAT_EMAIL matches, and the stop element is tested on
                ' later children only, so a match counts only if DAT_EMAILISSTOP comes after
                ' DAT_EMAIL in the record. If it comes before, that record is skipped.
                If oNode.Name.Equals("DAT_EMAIL") AndAlso oNode.InnerText.Equals(_sEmail) Then bIsOk = True
                If bIsOk And oNode.Name.Equals("DAT_EMAILISSTOP") Then
                    bIsOk = False
                    ' The node list from GetElementsByTagName follows changes to the document, so
                    ' the method saves and returns straight after the removal instead of iterating
                    ' further.
                    oRecord.ParentNode.RemoveChild(oRecord)
                    bReturn = True
                    oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
                    Return bReturn
                End If
            Next
            bIsOk = False
        Next
        ' When no record matches, this method does not write the file.
        oNodesLst = Nothing
        oXmlDoc = Nothing
        Return bReturn
    End Function

    ''' <summary>
    ''' Works like XMLDELETEBYEMAIL but matches DAT_GSM and needs a DAT_SMSISSTOP element after it.
    ''' </summary>
    Public Shared Function XMLDELETEBYGSM(ByVal _sPath As String, ByVal _sGSM As String) As Boolean
        Dim bReturn As Boolean = False
        Dim oXmlDoc As New XmlDocument()
        oXmlDoc.Load(_sPath & "/FAST_DB/DATAS.XML")
        Dim oNodesLst As XmlNodeList = oXmlDoc.GetElementsByTagName("RECORD")

        For Each oRecord As XmlNode In oNodesLst
            Dim bIsOk As Boolean = False
            For Each oNode As XmlNode In oRecord.ChildNodes
                If oNode.Name.Equals("DAT_GSM") AndAlso oNode.InnerText.Equals(_sGSM) Then bIsOk = True
                If bIsOk And oNode.Name.Equals("DAT_SMSISSTOP") Then
                    bIsOk = False
                    oRecord.ParentNode.RemoveChild(oRecord)
                    bReturn = True
                    oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
                    Return bReturn
                End If
            Next
            bIsOk = False
        Next
        ' Unlike the email variant, the file is rewritten even when nothing was removed.
        oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
        oNodesLst = Nothing
        oXmlDoc = Nothing
        Return bReturn
    End Function

    ''' <summary>
    ''' Works like XMLDELETEBYGSM but uses DAT_FAX and DAT_FAXISSTOP, and it also saves when nothing
    ''' matched.
    ''' </summary>
    Public Shared Function XMLDELETEBYFAX(ByVal _sPath As String, ByVal _sFax As String) As Boolean
        Dim bReturn As Boolean = False
        Dim oXmlDoc As New XmlDocument()
        oXmlDoc.Load(_sPath & "/FAST_DB/DATAS.XML")
        Dim oNodesLst As XmlNodeList = oXmlDoc.GetElementsByTagName("RECORD")

        For Each oRecord As XmlNode In oNodesLst
            Dim bIsOk As Boolean = False
            For Each oNode As XmlNode In oRecord.ChildNodes
                If oNode.Name.Equals("DAT_FAX") AndAlso oNode.InnerText.Equals(_sFax) Then bIsOk = True
                If bIsOk And oNode.Name.Equals("DAT_FAXISSTOP") Then
                    bIsOk = False
                    oRecord.ParentNode.RemoveChild(oRecord)
                    bReturn = True
                    oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
                    Return bReturn
                End If
            Next
            bIsOk = False
        Next
        oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
        oNodesLst = Nothing
        oXmlDoc = Nothing
        Return bReturn
    End Function

    ''' <summary>
    ''' Keeps the matching record and marks it as stopped for email. It returns True only if a
    ''' DAT_EMAILISSTOP element follows the matching DAT_EMAIL element.
    ''' </summary>
    Public Shared Function XMLUPDATEBYEMAIL(ByVal _sPath As String, ByVal _sEmail As String) As Boolean
        Dim bReturn As Boolean = False
        Dim oXmlDoc As New XmlDocument()
        oXmlDoc.Load(_sPath & "/FAST_DB/DATAS.XML")
        Dim oNodesLst As XmlNodeList = oXmlDoc.GetElementsByTagName("RECORD")

        For Each oRecord As XmlNode In oNodesLst
            Dim bIsOk As Boolean = False
            For Each oNode As XmlNode In oRecord.ChildNodes
                If oNode.Name.Equals("DAT_EMAIL") AndAlso oNode.InnerText.Equals(_sEmail) Then bIsOk = True
                If bIsOk And oNode.Name.Equals("DAT_EMAILISSTOP") Then
                    bIsOk = False
                    ' Any earlier content of the stop element is replaced by the literal text
                    ' "True".
                    oNode.InnerText = "True"
                    bReturn = True
                    oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
                    Return bReturn
                End If
            Next
            bIsOk = False
        Next
        oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
        oNodesLst = Nothing
        oXmlDoc = Nothing
        Return bReturn
    End Function

    ''' <summary>
    ''' Same scan as XMLUPDATEBYEMAIL, applied to DAT_GSM and DAT_SMSISSTOP.
    ''' </summary>
    Public Shared Function XMLUPDATEBYGSM(ByVal _sPath As String, ByVal _sGSM As String) As Boolean
        Dim bReturn As Boolean = False
        Dim oXmlDoc As New XmlDocument()
        oXmlDoc.Load(_sPath & "/FAST_DB/DATAS.XML")
        Dim oNodesLst As XmlNodeList = oXmlDoc.GetElementsByTagName("RECORD")

        For Each oRecord As XmlNode In oNodesLst
            Dim bIsOk As Boolean = False
            For Each oNode As XmlNode In oRecord.ChildNodes
                If oNode.Name.Equals("DAT_GSM") AndAlso oNode.InnerText.Equals(_sGSM) Then bIsOk = True
                If bIsOk And oNode.Name.Equals("DAT_SMSISSTOP") Then
                    bIsOk = False
                    oNode.InnerText = "True"
                    bReturn = True
                    oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
                    Return bReturn
                End If
            Next
            bIsOk = False
        Next
        oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
        oNodesLst = Nothing
        oXmlDoc = Nothing
        Return bReturn
    End Function

    ''' <summary>
    ''' Same scan as XMLUPDATEBYEMAIL, applied to DAT_FAX and DAT_FAXISSTOP.
    ''' </summary>
    Public Shared Function XMLUPDATEBYFAX(ByVal _sPath As String, ByVal _sFax As String) As Boolean
        Dim bReturn As Boolean = False
        Dim oXmlDoc As New XmlDocument()
        oXmlDoc.Load(_sPath & "/FAST_DB/DATAS.XML")
        Dim oNodesLst As XmlNodeList = oXmlDoc.GetElementsByTagName("RECORD")

        For Each oRecord As XmlNode In oNodesLst
            Dim bIsOk As Boolean = False
            For Each oNode As XmlNode In oRecord.ChildNodes
                If oNode.Name.Equals("DAT_FAX") AndAlso oNode.InnerText.Equals(_sFax) Then bIsOk = True
                If bIsOk And oNode.Name.Equals("DAT_FAXISSTOP") Then
                    bIsOk = False
                    oNode.InnerText = "True"
                    bReturn = True
                    oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
                    Return bReturn
                End If
            Next
            bIsOk = False
        Next
        oXmlDoc.Save(_sPath & "/FAST_DB/DATAS.XML")
        oNodesLst = Nothing
        oXmlDoc = Nothing
        Return bReturn
    End Function

    ''' <summary>
    ''' Returns GBR unless a listed two-letter code appears anywhere in the lowercased culture
    ''' string. A Nothing argument throws when ToLower is called.
    ''' </summary>
    Public Shared Function getLangFromCulture(ByVal _sCulture As String) As String
        Dim Lang As String = "GBR"
        ' The checks are substring tests run in this order, so the first hit wins. For example
        ' "es-AR" reaches the "ar" test before the "es" test and yields ARA, not ESP.
        If _sCulture.ToLower().Contains("fr") Then
            Lang = "FRA"
        ElseIf _sCulture.ToLower().Contains("de") Then
            Lang = "DEU"
        ElseIf _sCulture.ToLower().Contains("en") Then
            Lang = "GBR"
        ElseIf _sCulture.ToLower().Contains("pt") Then
            Lang = "POR"
        ElseIf _sCulture.ToLower().Contains("it") Then
            Lang = "ITA"
        ElseIf _sCulture.ToLower().Contains("el") Then
            Lang = "GRE"
        ElseIf _sCulture.ToLower().Contains("nl") Then
            Lang = "NEE"
        ElseIf _sCulture.ToLower().Contains("ar") Then
            Lang = "ARA"
        ElseIf _sCulture.ToLower().Contains("sv") Then
            Lang = "SUE"
        ElseIf _sCulture.ToLower().Contains("es") Then
            Lang = "ESP"
        ElseIf _sCulture.ToLower().Contains("pl") Then
            Lang = "POL"
        ElseIf _sCulture.ToLower().Contains("ru") Then
            Lang = "RUS"
        ElseIf _sCulture.ToLower().Contains("ko") Then
            Lang = "COR"
        ElseIf _sCulture.ToLower().Contains("ja") Then
            Lang = "JAP"
        ElseIf _sCulture.ToLower().Contains("zh") Then
            Lang = "CHI"
        End If
        Return Lang
    End Function

    ''' <summary>
    ''' Returns the TRA_TEXTE of the first RECORD whose TRA_INDEX equals _iIndex. It returns an
    ''' empty string when no record matches, or when TRA_TEXTE does not follow TRA_INDEX in the
    ''' record.
    ''' </summary>
    Public Shared Function XMLGETTRANSLATION(ByVal _sPath As String, ByVal _sLang As String, ByVal _iIndex As Integer) As String
        Dim sReturn As String = ""
        Dim oXmlDoc As New XmlDocument()
        ' The language code from getLangFromCulture becomes part of the file name. For example FRA
        ' loads XML/TRANSLATIONS_FRA.XML.
        oXmlDoc.Load(_sPath & "/XML/TRANSLATIONS_" & _sLang & ".XML")
        Dim oNodesLst As XmlNodeList = oXmlDoc.GetElementsByTagName("RECORD")

        For Each oRecord As XmlNode In oNodesLst
            Dim bIsOk As Boolean = False
            For Each oNode As XmlNode In oRecord.ChildNodes
                ' The index is compared as text: 12 becomes "12", so a stored value such as "012"
                ' or " 12" never matches.
                If oNode.Name.Equals("TRA_INDEX") AndAlso oNode.InnerText.Equals(CStr(_iIndex)) Then bIsOk = True
                If bIsOk AndAlso oNode.Name.Equals("TRA_TEXTE") Then
                    sReturn = oNode.InnerText
                    bIsOk = False
                    oNodesLst = Nothing
                    oXmlDoc = Nothing
                    Return sReturn
                End If
            Next
            bIsOk = False
        Next
        oNodesLst = Nothing
        oXmlDoc = Nothing
        ' This method only reads, so the document is never saved.
        Return sReturn
    End Function

End Class
