''' <summary>
''' Calls the job that the arguments name on the data copied beside this program, which stands for
''' the site's folder, and prints the result.
''' </summary>
Module Program
    Sub Main(ByVal _sArgs As String())
        Dim sPath As String = AppContext.BaseDirectory
        Select Case _sArgs(0)
            Case "lang"
                Console.WriteLine(XMLFASTDB.getLangFromCulture(_sArgs(1)))
            Case "translate"
                Console.WriteLine(XMLFASTDB.XMLGETTRANSLATION(sPath, XMLFASTDB.getLangFromCulture(_sArgs(1)), CInt(_sArgs(2))))
            Case "deletebyemail"
                Console.WriteLine(XMLFASTDB.XMLDELETEBYEMAIL(sPath, _sArgs(1)))
            Case "deletebygsm"
                Console.WriteLine(XMLFASTDB.XMLDELETEBYGSM(sPath, _sArgs(1)))
            Case "deletebyfax"
                Console.WriteLine(XMLFASTDB.XMLDELETEBYFAX(sPath, _sArgs(1)))
            Case "updatebyemail"
                Console.WriteLine(XMLFASTDB.XMLUPDATEBYEMAIL(sPath, _sArgs(1)))
            Case "updatebygsm"
                Console.WriteLine(XMLFASTDB.XMLUPDATEBYGSM(sPath, _sArgs(1)))
            Case "updatebyfax"
                Console.WriteLine(XMLFASTDB.XMLUPDATEBYFAX(sPath, _sArgs(1)))
        End Select
    End Sub
End Module
