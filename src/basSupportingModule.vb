''' <summary>
''' Collects report text and run-log messages in shared arrays and writes arrays out to the console,
''' a plain text file, or XML and HTML files. Report lines go into astrInfo through
''' UpDateReportArray. WriteToScreen both prints a message and appends it to aStrLogArr, so that log
''' grows with every call. When an XML or HTML write fails, the error goes through WriteToScreen and
''' then aStrLogArr is saved to a log file via WriteOutTheArraytoConsole and SavePickList.
''' </summary>
Module basSupportingModule

    Public Sub UpDateReportArray(strText As String, incArray As Integer)
        ' Returns without storing anything when bHyperURLOn is True and bStartLogging is False.
        ' Otherwise the upper bound grows by incArray and only the new last slot gets strText.
        ' From upper bound 3 with incArray 2, slot 5 holds the text and slot 4 stays Nothing. With
        ' incArray 0, the current last entry is overwritten.
        If bHyperURLOn = True And bStartLogging = False Then Exit Sub

        'Increase the array 
        ReDim Preserve astrInfo(UBound(astrInfo) + incArray)

        'Add the new text to the array now 
        astrInfo(UBound(astrInfo)) = strText

    End Sub

    ''' <summary>
    ''' Prints each element on its own line. If a file name is given, the array goes to SavePickList
    ''' instead and nothing is printed.
    ''' </summary>
    Public Function WriteOutTheArraytoConsole(strArray As Array, strfilename As String) As Boolean
        On Error GoTo bye
        Dim iCounter As Integer = 0

        If strfilename <> "" Then
            ' SavePickList returns -1 on success and 0 on failure, which convert to True and False
            ' here.
            WriteOutTheArraytoConsole = SavePickList(strfilename, strArray)
            Exit Function
        End If

        For iCounter = 0 To UBound(strArray)
            Console.WriteLine(strArray(iCounter))
        Next iCounter

        Return True

' The function result is never assigned on this path, so the function returns False after the
' message.
Bye:
        Console.WriteLine("Error has occurred " & Err.Description & " in module WriteOutTheArraytoConsole")
    End Function

    Public Sub WriteFileElement(writer As System.Xml.XmlWriter, _
                           strFilename As String, ifilesize As Integer, _
                           strValid As String)
        writer.WriteStartElement("File")
        writer.WriteElementString("File_Name", strFilename)
        writer.WriteElementString("FileSize_kb", System.Xml.XmlConvert.ToString(ifilesize))
        writer.WriteElementString("Is_It_Valid", strValid)
        writer.WriteEndElement()
    End Sub
    Public Function ReWriteArrayToXML(strXMLTitle As String, strFileName As String) As Boolean
        On Error GoTo bye

        Dim settings As New System.Xml.XmlWriterSettings()
        settings.Indent = True
        settings.NewLineOnAttributes = True

        Using w As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(strFileName, settings)

            ' Write the XML declaration.
            w.WriteStartDocument()
            ' Only the declaration and an empty root element named strXMLTitle are written. Any
            ' existing file at strFileName is replaced.
            w.WriteStartElement(strXMLTitle)

            ' This writes the final Element.
            w.WriteEndElement()

            w.WriteEndDocument()
            w.Flush()

        End Using

        Return True

Bye:
        ' WriteToScreen also appends this message to aStrLogArr, so the message is included in the
        ' log saved next.
        WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module ReWriteArrayToXML", "FAILURE - ERROR")
        ' On error the run log is saved to GarvoNor.Log.
        If WriteOutTheArraytoConsole(aStrLogArr, "GarvoNor.Log") = True Then
            Console.WriteLine("Log Written - Check it as there was an error!")
        End If
    End Function

    Public Function ReWriteArrayToHTML(strarray As Array, strfileName As String) As Boolean
        On Error GoTo bye
        Dim i As Integer = 0

        Dim settings As New System.Xml.XmlWriterSettings()
        settings.Indent = True
        ' With no declaration, the output file starts directly at the html element.
        settings.OmitXmlDeclaration = True

        Using w As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(strfileName, settings)

            ' One paragraph per item; the writer escapes the text.
            w.WriteStartElement("html")
            w.WriteStartElement("body")
            For i = 0 To UBound(strarray)
                w.WriteElementString("p", strarray(i))
            Next i
            w.WriteEndElement()
            w.WriteEndElement()
            w.Flush()

        End Using

        Return True

Bye:
        WriteToScreen("Error has occurred " & Trim(Str(Err.Number)) & " " & Err.Description & " in module ReWriteArrayToHTML", "FAILURE - ERROR")
        If WriteOutTheArraytoConsole(aStrLogArr, "GarvoNor.Log") = True Then
            Console.WriteLine("Log Written - Check it as there was an error!")
        End If
    End Function
    ''' <summary>
    ''' Concatenates strChar iReplicate times, so "-" and 3 give "---". A count of zero or less
    ''' returns an empty string.
    ''' </summary>
    Public Function CharReplicate(strChar As String, iReplicate As Integer)
        Dim i As Integer = 0
        Dim strReplicated As String = ""
        For i = 1 To iReplicate
            strReplicated = strReplicated & strChar
        Next i
        Return strReplicated

    End Function

    Public Function SavePickList(ByRef strFname As String, ByRef strArrayToWrite() As String) As Short
        On Error GoTo Bye
        Dim i As Integer = 0
        Dim iFileNumber As Short
        Dim iResult As Short

        ' Get Next free file handle.
        iFileNumber = FreeFile()
        ' Deleting an existing file first means the output holds only this array's lines.
        If FileExists(strFname) = True Then Kill(strFname)
        ' Create or open file for Input/Output.
        FileOpen(iFileNumber, strFname, OpenMode.Output)
        ' Write line Input to sequential file.

        iResult = -1

        For i = 0 To UBound(strArrayToWrite)
            PrintLine(iFileNumber, strArrayToWrite(i))
        Next i

        ' Close file.
        FileClose(iFileNumber)

[Exit]:
        Return iResult

Bye:
        ' iResult is only -1 once the file is open, so an error before opening skips FileClose.
        If iResult <> 0 Then FileClose(iFileNumber)
        iResult = 0
        GoTo [Exit]
    End Function

    Public Function FileExists(strFileName As String) As Boolean
        On Error Resume Next
        ' FileLen raises an error for a path it cannot read. With Resume Next that leaves
        ' Err.Number nonzero, so the result is False.
        FileLen(strFileName)
        Return Err.Number = 0
    End Function

    Public Sub WriteToScreen(strWriteToScreen As String, strSystemPointCode As String)
        On Error Resume Next
        Console.WriteLine(strWriteToScreen & " : " & strSystemPointCode)
        ' Each message, besides being printed, is appended to aStrLogArr, which the XML and HTML
        ' error paths later save to the log file.
        ReDim Preserve aStrLogArr(UBound(aStrLogArr) + 1)
        aStrLogArr(UBound(aStrLogArr)) = strWriteToScreen & " : " & strSystemPointCode
        ' strSystemPoint keeps only the code from the most recent call.
        strSystemPoint = strSystemPointCode
    End Sub

End Module
