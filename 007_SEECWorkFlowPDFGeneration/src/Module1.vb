' Converts one Solid Edge document named on the command line into an export file and then writes
' workflow values into its custom properties. Main parses the switches into module-level fields,
' opens a log in the temp folder, checks that the export type suits the file extension, starts
' Solid Edge, and either saves the document once or saves each qualifying draft sheet as its own
' file. Afterwards the INI beside the executable is first given any missing default keys and then
' read, and INI switches are paired with command-line values in two index-aligned lists that
' AddCustomProperty writes. All state lives in shared fields, so Main's call order matters: the
' FSO must exist before the log, and the version must be read before the registry check.
Imports SolidEdge.Framework.Interop
Imports SolidEdge.Assembly.Interop
Imports SolidEdge.Part.Interop
Imports SolidEdge.Draft.Interop
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Module-level fields carry state between the parsing, export and property steps, so each method
''' reads values that earlier calls in Main have set.
''' </summary>
Module Module1
    Public SEType As Type
    ''' <summary>
    ''' Started by ConnectToSolidEdge; the image export reads ActiveWindow from it, and Main calls
    ''' Quit on it after the document is closed.
    ''' </summary>
    Public objSEApp As SolidEdge.Framework.Interop.Application
    Public objPartDoc As SolidEdge.Part.Interop.PartDocument
    Public objAssemblyDoc As SolidEdge.Assembly.Interop.AssemblyDocument
    Public objDraftDoc As SolidEdge.Draft.Interop.DraftDocument
    ''' <summary>
    ''' Filled by ParseCommandlineInput from the -i=, -o= and -t= switches; a missing switch leaves
    ''' its field Nothing, and Main treats a Nothing input name like an empty one.
    ''' </summary>
    Public strInputFilename, strOutputFilename, strExportAs, strOutPutFolder As String
    Public strSolidEdgeIsVisible As String
    ''' <summary>
    ''' Raw text of -w=, -h=, -c= and -q=; Main turns width, height and colour depth into numbers
    ''' with Val just before a draft image export, so text Val can't read becomes 0.
    ''' </summary>
    Public strWidth, strHeight, strResolution, strColorDepth, strImageQuality As String
    Public strLogFile As String
    Public strTranslatedFilename As String
    ''' <summary>
    ''' Set in Main from DetermineTypeOfTranslation; blnImageTranslator is the flag that picks the
    ''' image path for a draft.
    ''' </summary>
    Public bln3DTranslator, bln2DTranslator, blnImageTranslator As Boolean
    Public strExtension As String
    ''' <summary>
    ''' Numeric width and height passed to SaveAsImage; set from strWidth and strHeight in Main.
    ''' </summary>
    Public dblWidth, dblHeight As Double
    Public lngResolution As Integer
    Public intColorDepth As Integer
    Public objImageQuality As SolidEdge.Framework.Interop.SeImageQualityType
    Public strSEVersion As String
    ''' <summary>
    ''' Filled by getSolidEdgeVersion; strMajorVersion is spliced into the registry key that
    ''' ConnectToSolidEdge checks.
    ''' </summary>
    Public strMajorVersion, strMinorVersion, strServicePackVersion, strBuildNumber As String
    Public strLogFilename As String
    Public strTmpFolder As String
    ''' <summary>
    ''' One FileSystemObject shared by all methods; GetTmpFolder creates it first, and the other
    ''' methods create it only when it is still Nothing.
    ''' </summary>
    Public FSO As Scripting.Interop.FileSystemObject
    ''' <summary>
    ''' Log writer opened by CreateLogFile and closed at the end of Main; it is Nothing until
    ''' CreateLogFile runs.
    ''' </summary>
    Public LogFiletxtStream As Scripting.Interop.TextStream
    Public strMultipleSheet As String
    ''' <summary>
    ''' Value of -r=; it is added as the value of the status property only when both this and
    ''' strInputSEStatuspropertyName are non-empty.
    ''' </summary>
    Public strInputStatus As String = ""
    ''' <summary>
    ''' Property name read from the INI key SELinkedStatusPropertyName=; it receives strInputStatus.
    ''' </summary>
    Public strInputSEStatuspropertyName As String = ""
    ''' <summary>
    ''' Set from -n=; the string is converted to Integer on assignment, so a non-numeric value
    ''' throws inside ParseCommandlineInput.
    ''' </summary>
    Public intNumberOfPropertiesPassedInto As Integer = 0
    Public PropertyValuesInOrder As ArrayList
    ''' <summary>
    ''' Names of the custom properties to write, kept index-aligned with arrayPropUserValues because
    ''' AddCustomProperty pairs them by position.
    ''' </summary>
    Public arrayPropertyNames As ArrayList
    Public strReviewerName As String
    Public strReviewerDate As String
    Public strApproverName As String
    Public strApproverDate As String
    Public strPreparedName As String
    Public strPreparedDate As String
    ''' <summary>
    ''' Set from ConvertDatePropertyToDateType= in the INI; when True, date properties are written
    ''' as Date values through CDate.
    ''' </summary>
    Public blnMakeDateType As Boolean = False
    ''' <summary>
    ''' True when the registry value EdgeManagerMode reads "1" before Solid Edge starts;
    ''' ConnectToSolidEdge then writes 0 to that value.
    ''' </summary>
    Public blnTcEMode As Boolean

    ''' <summary>
    ''' Whole INI lines of the form switch=property, in file order and without exact duplicates.
    ''' </summary>
    Public arrayPropUserNames As ArrayList
    ''' <summary>
    ''' Values found on the command line for INI switches, appended by parseSEPropertyInformation,
    ''' plus the -r= status when Main adds it; index-aligned with arrayPropertyNames.
    ''' </summary>
    Public arrayPropUserValues As ArrayList
    ''' <summary>
    ''' Left-hand part of each INI entry up to and including the "=", without duplicates; built by
    ''' readINI.
    ''' </summary>
    Public arrayinputPropertySwitches As ArrayList
    ''' <summary>
    ''' added to store other commandline arguments passed to the function in this tool
    ''' </summary>
    ''' <remarks></remarks>
    Public StoredCommandLineArguments As ArrayList = Nothing

    ''' <summary>
    ''' added to store list of date property names
    ''' </summary>
    ''' <remarks></remarks>
    Public ListOfDatePropertyNames As ArrayList = Nothing

    ''' <summary>
    ''' added to store string names to replace for dislay name
    ''' </summary>
    ''' <remarks></remarks>
    Public ReplacementStrings As Hashtable = Nothing
    ''' <summary>
    ''' Folder of the executable; Main looks for the INI file here.
    ''' </summary>
    Public strAppPath As String
    ''' <summary>
    ''' Raw command-line arguments and their count, kept for the argument scans that run after
    ''' parsing.
    ''' </summary>
    Public args As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
    Public argCount As Integer

    ''' <summary>
    ''' Runs one conversion: reads the switches, opens the input document in Solid Edge, exports it
    ''' (each working sheet of a draft) and writes the workflow properties that the INI next to the
    ''' program names. Returns 0 on success, 1 for a missing input file, 2 for an export type that
    ''' does not fit the document, 3 when Solid Edge or the document can't be opened, 4 when the
    ''' export fails.
    ''' </summary>
    Function Main() As Integer
        args = My.Application.CommandLineArgs
        argCount = args.Count
        strAppPath = My.Application.Info.DirectoryPath
        ' The lists are created before parsing because ParseCommandlineInput appends every
        ' argument to StoredCommandLineArguments.
        StoredCommandLineArguments = New ArrayList
        arrayPropUserNames = New ArrayList
        arrayPropUserValues = New ArrayList
        arrayinputPropertySwitches = New ArrayList
        arrayPropertyNames = New ArrayList
        ListOfDatePropertyNames = New ArrayList
        ReplacementStrings = New Hashtable
        ' Each argument is matched against the known switches; every argument, known or not, is
        ' also kept for the later INI lookup.
        For i As Integer = 0 To argCount - 1
            ParseCommandlineInput(args.Item(i))
        Next

        ' GetTmpFolder also creates the shared FSO, which CreateLogFile and the input check below
        ' depend on, so it must run first.
        strTmpFolder = GetTmpFolder()
        ' When the temp folder can't be found GetTmpFolder returns "", and the log path becomes
        ' "\SEEC_WorkFlow_PDF_Generation.log".
        strLogFilename = strTmpFolder + "\SEEC_WorkFlow_PDF_Generation.log"
        CreateLogFile(strLogFilename)

        Dim intExitCode As Integer = 0
        ' Text after the last dot: "C:\cad\bracket.par" gives "par"; a name without a dot gives
        ' the whole name because InStrRev returns 0 and Mid starts at 1.
        Dim strDocType As String = Mid(strInputFilename, InStrRev(strInputFilename, ".") + 1)
        ' A missing -i= leaves strInputFilename Nothing, which VB compares equal to "", so that
        ' case also ends with exit code 1.
        If strInputFilename = "" OrElse Not FSO.FileExists(strInputFilename) Then
            Console.WriteLine("Error:  Input file " + strInputFilename + " does not exist")
            LogFiletxtStream.WriteLine("Input file " + strInputFilename + " does not exist")
            intExitCode = 1
        ElseIf Not IsExportAsValid(strExportAs, strDocType) Then
            Console.WriteLine("Error:  Export type " + strExportAs + " is not valid for a " + strDocType + " document")
            LogFiletxtStream.WriteLine("Export type " + strExportAs + " is not valid for a " + strDocType + " document")
            intExitCode = 2
        Else
            ' An unknown type returns "", and then none of the three flags is set.
            Select Case DetermineTypeOfTranslation(strExportAs)
                Case "3DTranslator" : bln3DTranslator = True
                Case "2DTranslator" : bln2DTranslator = True
                Case "ImageTranslator" : blnImageTranslator = True
            End Select
            ' The version must be read before ConnectToSolidEdge, which builds its registry key
            ' from strMajorVersion.
            getSolidEdgeVersion()
            If Not ConnectToSolidEdge() Then
                intExitCode = 3
            Else
                Dim objDoc As Object = Nothing
                Try
                    ' A failed open leaves objDoc Nothing, so the export and property steps are
                    ' skipped while Solid Edge is still quit.
                    objDoc = objSEApp.Documents.Open(strInputFilename)
                Catch ex As Exception
                    Console.WriteLine("Error:  Could not open " + strInputFilename)
                    LogFiletxtStream.WriteLine("Could not open " + strInputFilename + " " + ex.Message)
                    intExitCode = 3
                End Try
                If objDoc IsNot Nothing Then
                    Dim blnExported As Boolean
                    ' Every type except DFT is saved once under the -o= name; drafts are saved
                    ' sheet by sheet.
                    If UCase(strDocType) <> "DFT" Then
                        objDoc.SaveAs(strOutputFilename)
                        blnExported = True
                    ElseIf blnImageTranslator AndAlso UCase(strExportAs) <> "PDF" Then
                        ' Val reads leading digits only, so "800px" gives 800 and text without a
                        ' number gives 0; the Double assigned to intColorDepth is rounded to an
                        ' Integer.
                        dblWidth = Val(strWidth) : dblHeight = Val(strHeight) : intColorDepth = Val(strColorDepth)
                        blnExported = MakeEachWorkingSheetActiveAndSaveAsImageIt(objDoc)
                    Else
                        blnExported = MakeEachWorkingSheetActiveAndConvertIt(objDoc)
                    End If
                    ' A failed export still goes on to write properties and close the document, so
                    ' exit code 4 does not skip those steps.
                    If Not blnExported Then
                        Console.WriteLine("Error:  Export of " + strInputFilename + " as " + strExportAs + " failed")
                        LogFiletxtStream.WriteLine("Export of " + strInputFilename + " as " + strExportAs + " failed")
                        intExitCode = 4
                    End If

                    ' Properties are written only when this INI exists beside the executable;
                    ' without it the document is closed with no property changes.
                    Dim strIniFile As String = strAppPath + "\Define_SolidEdge_Properties_ForWorkflow_ToSync.ini"
                    If FSO.FileExists(strIniFile) Then
                        ' This call may append default keys to the INI, and it runs before readINI
                        ' so the defaults are read in the same run.
                        readIN_CheckforDateConversionAndMapEntries(strIniFile)
                        readINI(strIniFile)
                        ' Each INI line "switch=property" names the property that the value of that
                        ' switch on the command line is written to.
                        For Each strLine As String In arrayPropUserNames
                            ' Example: INI line "-desc=Title" gives the switch "-desc="; if
                            ' "-desc=Bracket" was passed, parseSEPropertyInformation appends
                            ' "Bracket" to the values and "Title" is appended here, so both lists
                            ' stay aligned. A switch with no matching argument adds to neither
                            ' list.
                            If parseSEPropertyInformation(Mid(strLine, 1, InStr(strLine, "="))) <> "NOT_FOUND" Then
                                arrayPropertyNames.Add(Mid(strLine, InStr(strLine, "=") + 1))
                            End If
                        Next
                        ' The status pair is added last, to both lists together, so the index
                        ' pairing still holds.
                        If strInputStatus <> "" AndAlso strInputSEStatuspropertyName <> "" Then
                            arrayPropertyNames.Add(strInputSEStatuspropertyName)
                            arrayPropUserValues.Add(strInputStatus)
                        End If
                        ' Its return code is ignored, so a property failure does not change the
                        ' exit code.
                        AddCustomProperty(objDoc, arrayPropertyNames, arrayPropUserValues)
                    End If
                    ' Close(True) runs for every opened document, whether or not the export and
                    ' the property update worked.
                    objDoc.Close(True)
                End If
                objSEApp.Quit()
            End If
        End If
        ' Closing the stream flushes the log; every return path of Main passes here.
        LogFiletxtStream.Close()
        Return intExitCode
    End Function

    ''' <summary>
    ''' Starts a new Solid Edge instance with alerts off and with visibility taken from -v=, after
    ''' first turning off the EdgeManagerMode registry value when it is set. Returns False only when
    ''' starting or setting up the instance throws.
    ''' </summary>
    Public Function ConnectToSolidEdge() As Boolean
        'Mod 20210301 Work around bug in Solid Edge when setting email addresses
        If RegValue(RegistryHive.CurrentUser, "Software\Unigraphics Solutions\Solid Edge\Version " + strMajorVersion + "\SolidEdge_TcE", "EdgeManagerMode") = "1" Then
            blnTcEMode = True
        End If

        If blnTcEMode = True Then
            Dim value = Nothing
            Try
                ' The value goes in as an Integer and is stored as a DWORD; a failed write, such
                ' as one denied access, is ignored and the start goes ahead.
                value = SetRegValue(RegistryHive.CurrentUser, "Software\Unigraphics Solutions\Solid Edge\Version " + strMajorVersion + "\SolidEdge_TcE", "EdgeManagerMode", "0")
            Catch ex As Exception
            End Try
        End If

        'Connect to Solid Edge
        Try
            ' Each call starts a new instance.
            objSEApp = CType(CreateObject("SolidEdge.Application"), SolidEdge.Framework.Interop.Application)
            objSEApp.DisplayAlerts = False

            ' Only the text TRUE, in any case, makes the window visible; a missing -v= keeps it
            ' hidden.
            If UCase(strSolidEdgeIsVisible) = "TRUE" Then
                objSEApp.Visible = True
            Else
                objSEApp.Visible = False
            End If

        Catch ex As Exception
            ' The message is printed only when CreateObject itself failed; an error after the
            ' instance exists returns False without a message.
            If objSEApp Is Nothing Then
                Console.WriteLine("Error:  Could not start Solid Edge")
                LogFiletxtStream.WriteLine("Could not start Solid Edge")
            End If
            Return False
        End Try

        objSEApp.DisplayAlerts = False

        Return True
    End Function
    ''' <summary>
    ''' Returns the part after the last backslash, e.g. "C:\cad\bracket.par" gives "bracket.par".
    ''' The name needs a backslash and at least four characters, because Mid throws when the start
    ''' computed from them is below 1 or the length is negative.
    ''' </summary>
    Public Function RemoveFilePath(ByVal strFname As String) As String
        Dim intResult As Integer
        Dim intLengthPath As Integer
        Dim strYN As String
        Dim strPathName As String

        intLengthPath = Len(strFname)
        intResult = InStrRev(strFname, "\")
        strYN = Mid(strFname, intLengthPath - 3, 1)
        strPathName = Mid(strFname, 1, intResult - 1)
        RemoveFilePath = Mid(strFname, intResult + 1, Len(strFname))
    End Function
    ''' <summary>
    ''' Maps an export extension, in any case, to one of three translator groups, or to "" when
    ''' unknown. IGS is in both the 3D and 2D lists; the 3D test runs first, so IGS always returns
    ''' "3DTranslator".
    ''' </summary>
    Public Function DetermineTypeOfTranslation(ByVal strtype As String) As String
        If UCase(strtype) = "IGS" Or UCase(strtype) = "JT" Or UCase(strtype) = "SAT" Or UCase(strtype) = "STL" _
            Or UCase(strtype) = "STP" Or UCase(strtype) = "X_B" Or UCase(strtype) = "X_T" Or UCase(strtype) = "XGL" Or UCase(strtype) = "PLMXML" _
            Or UCase(strtype) = "MODEL" Or UCase(strtype) = "EMS" Then
            Return ("3DTranslator")
        ElseIf UCase(strtype) = "IGS" Or UCase(strtype) = "DGN" Or UCase(strtype) = "DWG" Or UCase(strtype) = "DXF" Then
            Return ("2DTranslator")
        ElseIf UCase(strtype) = "BMP" Or UCase(strtype) = "JPG" Or UCase(strtype) = "TIF" Or UCase(strtype) = "PDF" _
        Or UCase(strtype) = "EMF" Or UCase(strtype) = "WRL" Then
            Return ("ImageTranslator")
        Else
            Return ("")
        End If

    End Function
    ''' <summary>
    ''' Checks the export type against a fixed list for each document extension, ignoring case.
    ''' Drafts accept image, PDF and 2D formats; PAR and PSM take the widest 3D list, including EMS;
    ''' ASM lacks EMS; PWD lacks both EMS and STL. Any other document type falls through and returns
    ''' the default False.
    ''' </summary>
    Public Function IsExportAsValid(ByVal strString As String, ByVal strDocType As String) As Boolean

        'tests whether or not the Export Type is supplied correctly for the document type
        If UCase(strDocType) = "DFT" Then
            If UCase(strString) = "BMP" Or UCase(strString) = "JPG" Or UCase(strString) = "TIF" _
            Or UCase(strString) = "EMF" Or UCase(strString) = "PDF" Or UCase(strString) = "IGS" _
            Or UCase(strString) = "DGN" Or UCase(strString) = "DWG" Or UCase(strString) = "DXF" Then
                IsExportAsValid = True
                Exit Function
            Else
                IsExportAsValid = False
                Exit Function

            End If
        ElseIf UCase(strDocType) = "PAR" Or UCase(strDocType) = "PSM" Then
            If UCase(strString) = "BMP" Or UCase(strString) = "JPG" Or UCase(strString) = "TIF" _
            Or UCase(strString) = "WRL" Or UCase(strString) = "PDF" Or UCase(strString) = "IGS" Or UCase(strString) = "JT" _
            Or UCase(strString) = "SAT" Or UCase(strString) = "STL" Or UCase(strString) = "STP" Or UCase(strString) = "X_B" _
            Or UCase(strString) = "X_T" Or UCase(strString) = "XGL" Or UCase(strString) = "PLMXML" Or UCase(strString) = "MODEL" Or UCase(strString) = "EMS" Then
                IsExportAsValid = True
                Exit Function
            Else
                IsExportAsValid = False
                Exit Function

            End If
        ElseIf UCase(strDocType) = "ASM" Then
            If UCase(strString) = "BMP" Or UCase(strString) = "JPG" Or UCase(strString) = "TIF" _
            Or UCase(strString) = "WRL" Or UCase(strString) = "PDF" Or UCase(strString) = "IGS" Or UCase(strString) = "JT" _
            Or UCase(strString) = "SAT" Or UCase(strString) = "STL" Or UCase(strString) = "STP" Or UCase(strString) = "X_B" _
            Or UCase(strString) = "X_T" Or UCase(strString) = "XGL" Or UCase(strString) = "PLMXML" Or UCase(strString) = "MODEL" Then
                IsExportAsValid = True
                Exit Function
            Else
                IsExportAsValid = False
                Exit Function

            End If
        ElseIf UCase(strDocType) = "PWD" Then
            If UCase(strString) = "BMP" Or UCase(strString) = "JPG" Or UCase(strString) = "TIF" _
            Or UCase(strString) = "WRL" Or UCase(strString) = "PDF" Or UCase(strString) = "IGS" Or UCase(strString) = "JT" _
            Or UCase(strString) = "SAT" Or UCase(strString) = "STP" Or UCase(strString) = "X_B" _
            Or UCase(strString) = "X_T" Or UCase(strString) = "XGL" Or UCase(strString) = "PLMXML" Or UCase(strString) = "MODEL" Then
                IsExportAsValid = True
                Exit Function
            Else
                IsExportAsValid = False
                Exit Function

            End If
        End If

    End Function
    ''' <summary>
    ''' Stores the argument, then tests it against the switches in a fixed order and puts everything
    ''' after the first match of that switch into its field. The switch may sit anywhere in the
    ''' argument and only the first switch in this order counts, so "-o=a-i=b" sets strInputFilename
    ''' to "b". Returns the value, or "" for an unknown argument; Main ignores the result.
    ''' </summary>
    Public Function ParseCommandlineInput(ByVal strCmdLine As String) As String

        Dim strRemainder As String
        Dim intresult As Integer

        'added to store other commandline arguments passed to the function in this tool
        Try
            StoredCommandLineArguments.Add(strCmdLine)
        Catch ex As Exception
            LogFiletxtStream.WriteLine("Error storing command line arguments " & ex.Message)
        End Try

        If InStr(strCmdLine, "-i=") <> 0 Then
            intresult = InStr(strCmdLine, "-i=")
            ' Mid with length Len(strCmdLine) takes everything to the end, e.g. "-i=C:\cad\a.par"
            ' gives "C:\cad\a.par".
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strInputFilename = Mid(strCmdLine, intresult + 3, Len(strCmdLine))

            intresult = 0
        ElseIf InStr(strCmdLine, "-o=") <> 0 Then
            intresult = InStr(strCmdLine, "-o=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strOutputFilename = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0
        ElseIf InStr(strCmdLine, "-t=") <> 0 Then
            intresult = InStr(strCmdLine, "-t=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strExportAs = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0

        ElseIf InStr(strCmdLine, "-w=") <> 0 Then
            intresult = InStr(strCmdLine, "-w=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strWidth = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0
        ElseIf InStr(strCmdLine, "-h=") <> 0 Then
            intresult = InStr(strCmdLine, "-h=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strHeight = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0
        ElseIf InStr(strCmdLine, "-r=") <> 0 Then
            intresult = InStr(strCmdLine, "-r=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strInputStatus = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0
        ElseIf InStr(strCmdLine, "-c=") <> 0 Then
            intresult = InStr(strCmdLine, "-c=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strColorDepth = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0
        ElseIf InStr(strCmdLine, "-v=") <> 0 Then
            intresult = InStr(strCmdLine, "-v=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strSolidEdgeIsVisible = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0
        ElseIf InStr(strCmdLine, "-q=") <> 0 Then
            intresult = InStr(strCmdLine, "-q=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strImageQuality = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0
        ElseIf InStr(strCmdLine, "-m=") <> 0 Then
            intresult = InStr(strCmdLine, "-m=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            strMultipleSheet = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0

        ElseIf InStr(strCmdLine, "-n=") <> 0 Then
            intresult = InStr(strCmdLine, "-n=")
            strRemainder = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intNumberOfPropertiesPassedInto = Mid(strCmdLine, intresult + 3, Len(strCmdLine))
            intresult = 0

        Else
            ' Unknown arguments stay in StoredCommandLineArguments, and that is how INI-defined
            ' switches reach parseSEPropertyInformation.
            Return ("")
        End If
        Return strRemainder
    End Function

    ''' <summary>
    ''' Reads the installed version through the SolidEdge.InstallData COM object and logs it. On
    ''' failure the version fields stay Nothing, and ConnectToSolidEdge then checks a registry key
    ''' path that has no version number.
    ''' </summary>
    Public Function getSolidEdgeVersion() As Boolean
        'Determine the Solid Edge Version
        Try
            Dim objSEInstalledVersion As SolidEdge.SEInstall.Interop.SEInstallData
            objSEInstalledVersion = _
                CType(CreateObject("SolidEdge.InstallData"),  _
                 SolidEdge.SEInstall.Interop.SEInstallData)

            strSEVersion = objSEInstalledVersion.GetVersion
            strServicePackVersion = objSEInstalledVersion.GetServicePackVersion()
            strMajorVersion = objSEInstalledVersion.GetMajorVersion()
            strMinorVersion = objSEInstalledVersion.GetMinorVersion()
            strBuildNumber = objSEInstalledVersion.GetBuildNumber()

            Console.WriteLine("Solid Edge Version information")
            LogFiletxtStream.WriteLine("Solid Edge Version information")
            Console.WriteLine("Solid Edge Version : " + strSEVersion)
            LogFiletxtStream.WriteLine("Solid Edge Version : " + strSEVersion)

            If Not objSEInstalledVersion Is Nothing AndAlso Marshal.IsComObject(objSEInstalledVersion) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objSEInstalledVersion)
            End If
        Catch ex As Exception
            Console.WriteLine("Solid Edge not installed on this machine.")
            LogFiletxtStream.WriteLine("Solid Edge not installed on this machine.")
        End Try
    End Function

    ''' <summary>
    ''' Creates the shared FSO if needed and returns the Windows temporary folder path, or "" when
    ''' either step throws.
    ''' </summary>
    Public Function GetTmpFolder() As String
        Try
            If FSO Is Nothing Then
                FSO = CType(CreateObject("Scripting.FileSystemObject"), Scripting.Interop.FileSystemObject)
            End If
            Return (FSO.GetSpecialFolder(Scripting.Interop.SpecialFolderConst.TemporaryFolder).Path)

        Catch ex As Exception
            Console.WriteLine("Error determining windows temporary folder location")
            LogFiletxtStream.WriteLine("Error determining windows temporary folder location")

        End Try
        Return ("")
    End Function

    ''' <summary>
    ''' Two collect-and-wait rounds: the first runs the finalizers of unreachable COM wrappers, and
    ''' the second collects what those finalizers freed. AddCustomProperty calls it after releasing
    ''' the property objects.
    ''' </summary>
    Public Function CleanUpMemory()
        System.GC.Collect(GC.MaxGeneration)
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect(GC.MaxGeneration)
        System.GC.WaitForPendingFinalizers()
    End Function

    ''' <summary>
    ''' Replaces any earlier log with a new ASCII file, with overwrite on. A failed delete is
    ''' ignored; a failed create stops the program at once through End, so Main never returns an
    ''' exit code.
    ''' </summary>
    Public Function CreateLogFile(ByVal fname As String) As Boolean

        '' See if a logfile already exists
        If FSO.FileExists(fname) Then
            Try
                FSO.DeleteFile(fname, True)
            Catch ex As Exception
            End Try
        End If

        '' Create the logfile
        Try
            LogFiletxtStream = FSO.CreateTextFile(fname, True, False)
            Return (True)
        Catch ex As Exception
            Console.WriteLine("Error creating log file " & fname)
            End
        End Try
    End Function


    ''*******************************************************************************

    Public Function MakeEachWorkingSheetActiveAndConvertIt(ByVal objdoc As SolidEdge.Draft.Interop.DraftDocument) As Boolean

        ' Exports each sheet whose SectionType is 0 by activating it and calling SaveAs on the
        ' document, one file per sheet. Returns True when all such sheets are saved, including
        ' when there are none, and False at the first failure, leaving files already written in
        ' place.
        Dim objsheets As SolidEdge.Draft.Interop.Sheets
        Dim objsheet As SolidEdge.Draft.Interop.Sheet
        Dim SolidEdgeFileName As String
        Dim strFileName, strSheetName, strExportedName As String


        Try
            objsheets = objdoc.Sheets
            ' Sheets is 1-based, so the loop runs from 1 to Count.
            For i As Integer = 1 To objsheets.Count
                objsheet = objsheets.Item(i)
                ' Sheets with any other SectionType are skipped and don't count as failures.
                If objsheet.SectionType = 0 Then
                    objsheet.Activate()
                    ' Drops the last four characters of the -o= name, which assumes a dot and a
                    ' three-letter extension. Example: "C:\out\plan.pdf", sheet "Sheet1" and type
                    ' "PDF" give "C:\out\plan_Sheet1.pdf".
                    strFileName = Mid(strOutputFilename, 1, Len(strOutputFilename) - 4)
                    ' The name is read from ActiveSheet right after Activate, so it belongs to the
                    ' sheet just activated.
                    strSheetName = objdoc.ActiveSheet.Name
                    strExportedName = strFileName + "_" + strSheetName + "." + LCase(strExportAs)

                    Try
                        If FSO Is Nothing Then
                            FSO = CType(CreateObject("Scripting.FileSystemObject"), Scripting.Interop.FileSystemObject)
                        End If
                        ' An existing file of the same name is removed before SaveAs; if the
                        ' delete fails, the whole export stops.
                        If FSO.FileExists(strExportedName) Then FSO.DeleteFile(strExportedName, True)
                    Catch ex As Exception
                        ' Each early exit releases both COM wrappers before returning, so the
                        ' references are not left to the garbage collector.
                        If Not objsheet Is Nothing AndAlso Marshal.IsComObject(objsheet) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheet)
                        End If
                        If Not objsheets Is Nothing AndAlso Marshal.IsComObject(objsheets) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheets)
                        End If
                        Return (False)
                    End Try

                    Try
                        objdoc.SaveAs(strExportedName)
                    Catch ex As Exception
                        If Not objsheet Is Nothing AndAlso Marshal.IsComObject(objsheet) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheet)
                        End If
                        If Not objsheets Is Nothing AndAlso Marshal.IsComObject(objsheets) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheets)
                        End If
                        Return (False)
                    End Try
                End If
            Next

            ' After the loop objsheet holds the last sheet examined, or Nothing when Sheets is
            ' empty.
            If Not objsheet Is Nothing AndAlso Marshal.IsComObject(objsheet) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheet)
            End If
            If Not objsheets Is Nothing AndAlso Marshal.IsComObject(objsheets) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheets)
            End If
            Return (True)

        Catch ex As Exception
            If Not objsheet Is Nothing AndAlso Marshal.IsComObject(objsheet) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheet)
            End If
            If Not objsheets Is Nothing AndAlso Marshal.IsComObject(objsheets) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheets)
            End If
            Return (False)

        End Try

    End Function

    ''' <summary>
    ''' Returns the sheet count of the first section in the active draft whose Type is 0 and that
    ''' holds sheets. Returns 0 when no such section exists, or when the active document is not a
    ''' draft, because the cast then throws.
    ''' </summary>
    Public Function DetermineNumberOfSheets() As Integer
        Dim objdoc As SolidEdge.Draft.Interop.DraftDocument
        Dim objsections As SolidEdge.Draft.Interop.Sections
        Dim intNumberWorkingSheets As Integer
        Try
            objdoc = CType(objSEApp.ActiveDocument, SolidEdge.Draft.Interop.DraftDocument)
            objsections = objdoc.Sections

            For i As Integer = 1 To objsections.Count
                If objsections.Item(i).Type = 0 Then
                    intNumberWorkingSheets = objsections.Item(i).Sheets.Count
                    If intNumberWorkingSheets > 0 Then
                        If Not objsections Is Nothing AndAlso Marshal.IsComObject(objsections) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsections)
                        End If
                        If Not objdoc Is Nothing AndAlso Marshal.IsComObject(objdoc) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objdoc)
                        End If
                        Return (intNumberWorkingSheets)
                    End If
                End If
            Next

        Catch ex As Exception
            If Not objsections Is Nothing AndAlso Marshal.IsComObject(objsections) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsections)
            End If
            If Not objdoc Is Nothing AndAlso Marshal.IsComObject(objdoc) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objdoc)
            End If
            Return (0)

        End Try

    End Function


    ''' <summary>
    ''' Writes each name/value pair, matched by index, to the document's Custom property set, then
    ''' saves the property sets and releases them. An error on one property is swallowed so the rest
    ''' are still written. Returns 0 on success and -1 when the property sets can't be reached or
    ''' saved.
    ''' </summary>
    Public Function AddCustomProperty(ByVal theDoc As Object, _
                                    ByVal arrayOfprops As ArrayList, _
                                    ByVal arrayOfPropValues As ArrayList) As Long

        LogFiletxtStream.WriteLine("entered property update function ")
        Dim objProperty As Object
        Try
            Dim objPropertySets As SolidEdge.Framework.Interop.PropertySets
            Dim objProperties As SolidEdge.Framework.Interop.Properties
            Dim intProperty As Integer

            objPropertySets = theDoc.Properties
            ' Only the "Custom" set is used; an error getting it goes straight to the -1 result.
            objProperties = objPropertySets.Item("Custom")

            LogFiletxtStream.WriteLine("about to update/add properties ")
            ' arrayOfPropValues needs at least as many entries as the names; a missing value makes
            ' Item throw, and that property is skipped.
            For intProperty = 0 To arrayOfprops.Count - 1
                Try
                    'Determine whether or not to convert the date property data to date property type in the part
                    If ListOfDatePropertyNames.Contains(arrayOfprops.Item(intProperty)) Then    'define in ini values to store the TC changed status for date conversion
                        ' Names listed as date properties are written here and skip the
                        ' display-name mapping below. With blnMakeDateType, CDate parses the text
                        ' using the current culture; text it can't parse is logged and the
                        ' property is not written.
                        If blnMakeDateType Then
                            Try
                                objProperties.Add(arrayOfprops.Item(intProperty), CDate(arrayOfPropValues.Item(intProperty)))

                            Catch ex As Exception
                                LogFiletxtStream.WriteLine("error trying to create DATE type property for " + arrayOfprops.Item(intProperty) + " " + ex.Message)
                            End Try

                        Else
                            objProperties.Add(arrayOfprops.Item(intProperty), arrayOfPropValues.Item(intProperty))
                        End If

                        ' Jumps to the end of the iteration so the text write below does not add
                        ' the same property a second time.
                        GoTo ExitLoop
                    End If

                    'replace the TCRS system name with more appropriate name if appropriate
                    Dim strPropValueToWrite As String = String.Empty
                    ' The lookup key is the value in upper case, matching readINI, which
                    ' upper-cases keys and display names. Example: INI pair "In Work:WIP" and
                    ' value "in work" write "WIP"; a value with no entry is written unchanged.
                    If ReplacementStrings.Contains(arrayOfPropValues.Item(intProperty).ToString.ToUpper) Then
                        strPropValueToWrite = ReplacementStrings.Item(arrayOfPropValues.Item(intProperty).ToString.ToUpper)
                    Else
                        strPropValueToWrite = arrayOfPropValues.Item(intProperty)
                    End If

                    'change the value name to match the value passed into the function
                    objProperties.Add(arrayOfprops.Item(intProperty), strPropValueToWrite)

ExitLoop:
                Catch ex As Exception
                End Try
            Next

            ' Saving happens once, after all the adds; if it throws, the releases below are
            ' skipped and the result is -1.
            If Not objPropertySets Is Nothing Then
                objPropertySets.Save()
            End If
            If Not objProperties Is Nothing AndAlso Marshal.IsComObject(objProperties) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objProperties)
                objProperties = Nothing
            End If
            If Not objPropertySets Is Nothing AndAlso Marshal.IsComObject(objPropertySets) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objPropertySets)
                objPropertySets = Nothing
            End If
            CleanUpMemory()
            AddCustomProperty = 0
            LogFiletxtStream.WriteLine("Finished  update/add properties ")

        Catch ex As Exception
            Dim strText = ex.Message.ToString()
            AddCustomProperty = -1

        End Try
    End Function
    Public Function RegValue(ByVal Hive As RegistryHive, _
      ByVal Key As String, _
      ByVal ValueName As String) As String
        '*****************************************
        'Reads a key value from the registry. Returns
        'the string value if it exists; "" if not.
        '*****************************************
        Dim RK As RegistryKey
        ' An unlisted hive leaves RK Nothing; OpenSubKey then throws inside the Try, and the
        ' function returns Nothing.
        Select Case Hive
            Case RegistryHive.ClassesRoot
                RK = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                RK = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                RK = Registry.CurrentUser
            Case RegistryHive.DynData
                RK = Registry.DynData
            Case RegistryHive.LocalMachine
                RK = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                RK = Registry.PerformanceData
            Case RegistryHive.Users
                RK = Registry.Users
        End Select

        Dim Errmessage As String
        Dim strValue As String
        Dim testValue As String
        Dim RegKey As Microsoft.Win32.RegistryKey
        Try
            ' Opens the key read-only; a missing key leaves strValue Nothing, which VB compares
            ' equal to "".
            RegKey = RK.OpenSubKey(Key)
            If Not RegKey Is Nothing Then
                ' GetValue returns an Object that is converted to String on assignment, so a DWORD
                ' comes back as its decimal text.
                strValue = RegKey.GetValue(ValueName)
                testValue = RegKey.GetValue(ValueName)
                RegKey.Close()
            End If
        Catch Ex As Exception
            Errmessage = Ex.Message
        Finally
            If Errmessage = "" And strValue = "" Then
                Errmessage = "No value found for requested registry key"
            End If
        End Try
        Return strValue
    End Function

    ''' <summary>
    ''' Opens the key for writing, returns the previous value as text and stores intValue, which
    ''' SetValue writes as a DWORD. A missing key writes nothing and returns Nothing; errors are
    ''' caught, and whatever was read before the error is returned.
    ''' </summary>
    Public Function SetRegValue(ByVal Hive As RegistryHive, _
         ByVal Key As String, _
         ByVal ValueName As String, ByVal intValue As Integer) As String
        '*****************************************
        'writes a key value from the registry. 
        '*****************************************
        Dim RK As RegistryKey
        Select Case Hive
            Case RegistryHive.ClassesRoot
                RK = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                RK = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                RK = Registry.CurrentUser
            Case RegistryHive.DynData
                RK = Registry.DynData
            Case RegistryHive.LocalMachine
                RK = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                RK = Registry.PerformanceData
            Case RegistryHive.Users
                RK = Registry.Users
        End Select

        Dim Errmessage As String
        Dim strValue As String
        Dim testValue As String
        Dim RegKey As Microsoft.Win32.RegistryKey
        Try
            RegKey = RK.OpenSubKey(Key, True)
            If Not RegKey Is Nothing Then
                strValue = RegKey.GetValue(ValueName)
                RegKey.SetValue(ValueName, intValue)
                RegKey.Close()
            End If
        Catch Ex As Exception
            Errmessage = Ex.Message
        Finally
            If Errmessage = "" And strValue = "" Then
                Errmessage = "No value found for requested registry key"
            End If
        End Try
        Return strValue
    End Function

    ''' <summary>
    ''' Makes sure the INI holds the ConvertDatePropertyToDateType= and System-DisplayNameMapping=
    ''' keys. A first pass scans uncommented lines for each key, ignoring case; for each missing key
    ''' the file is read again, empty lines are dropped, and a comment plus a default entry are
    ''' appended before it is written back. Errors are logged, and Main calls readINI next either
    ''' way.
    ''' </summary>
    Public Sub readIN_CheckforDateConversionAndMapEntries(ByVal oFilename As String)
        Dim InfoFile As Scripting.Interop.TextStream = Nothing
        Dim strTmp As String = ""
        Dim i, intResult As Integer
        Dim blnDateConversionArgumentExist As Boolean = False
        Dim blnDisplayMapArgumentExist As Boolean = False
        Dim strSpecLine As String = String.Empty
        If FSO Is Nothing Then
            FSO = CType(CreateObject("Scripting.FileSystemObject"),  _
                            Scripting.Interop.FileSystemObject)
        End If

        Try
            InfoFile = FSO.OpenTextFile(oFilename, Scripting.Interop.IOMode.ForReading, False, Scripting.Interop.Tristate.TristateUseDefault)
            ' A key on a line starting with # does not count, so a commented-out key gets a new
            ' default entry.
            Do Until InfoFile.AtEndOfStream
                strTmp = InfoFile.ReadLine
                'dont process if this line starts with a #
                If Mid(strTmp, 1, 1) <> "#" _
                              AndAlso strTmp <> String.Empty Then   '' Make sure that we're not at a comment line

                    If InStr(strTmp, "System-DisplayNameMapping=", CompareMethod.Text) <> 0 Then
                        blnDisplayMapArgumentExist = True
                    End If
                    If InStr(strTmp, "ConvertDatePropertyToDateType=", CompareMethod.Text) <> 0 Then
                        blnDateConversionArgumentExist = True
                    End If
                End If
                strTmp = String.Empty                    '' Clear it out
            Loop
            ' The reading stream is closed and released before the file is rewritten with
            ' File.WriteAllLines.
            InfoFile.Close()
            If Marshal.IsComObject(InfoFile) Then Marshal.ReleaseComObject(InfoFile)

            Dim astrLines() As String = Nothing
            If Not blnDateConversionArgumentExist Then

                'read the ini file and store the content 
                astrLines = Nothing
                astrLines = File.ReadAllLines(oFilename)


                'loop thru the contents checking for empty lines
                Dim lngLen = astrLines.Length()
                Dim lst = New List(Of String)()

                For i = 0 To lngLen - 1
                    ' Only fully empty lines are dropped; lines holding spaces are kept.
                    If astrLines(i) <> String.Empty Then
                        lst.Add(astrLines(i))
                    End If

                Next
                lst.Add("#If ConvertDatePropertyToDateType = True the custom Property containing the Date will be a Date type Property In Solid Edge If False Then the type will be TEXT.   PLEASE edit appropriately!")
                ' The default FALSE keeps date properties as text until the INI is edited.
                lst.Add("ConvertDatePropertyToDateType=FALSE")


                'Write contents back to the file
                Dim strNewContents As String()
                Try
                    strNewContents = lst.ToArray()
                    File.WriteAllLines(oFilename, strNewContents)
                    Console.WriteLine("Added default entry for Date conversion to the Define_SolidEdge_Properties_ForWorkflow_ToSync.ini file.   PLEASE edit appropriately!")
                    LogFiletxtStream.WriteLine("Added default entry for Date conversion to the Define_SolidEdge_Properties_ForWorkflow_ToSync.ini file.   PLEASE edit appropriately!")
                Catch ex As Exception
                    Console.WriteLine("Error updating the Define_SolidEdge_Properties_ForWorkflow_ToSync.ini file", " " + ex.Message)
                    LogFiletxtStream.WriteLine("Error updating the Define_SolidEdge_Properties_ForWorkflow_ToSync.ini file " + ex.Message)
                    LogFiletxtStream.WriteLine("Add the following lines to the file and edit appropriately: " + oFilename)
                    LogFiletxtStream.WriteLine("#If ConvertDatePropertyToDateType = True the custom Property containing the Date will be a Date type Property In Solid Edge If False Then the type will be TEXT")
                    LogFiletxtStream.WriteLine("ConvertDatePropertyToDateType=FALSE")
                End Try
            End If

            If Not blnDisplayMapArgumentExist Then

                'read the ini file and store the content 
                astrLines = Nothing
                ' The file is read again here, so when both keys are missing the date lines added
                ' above are kept.
                astrLines = File.ReadAllLines(oFilename)

                'loop thru the contents checking for empty lines
                Dim lngLen = astrLines.Length()
                Dim lst = New List(Of String)()

                For i = 0 To lngLen - 1
                    If astrLines(i) <> String.Empty Then
                        lst.Add(astrLines(i))
                    End If

                Next

                lst.Add("# provide a map For potential system names passed by the TCRS handler To be replaced With desired display name.  key pair seperated by comma For multiple key pairs.  PLEASE edit appropriately!")
                lst.Add("System-DisplayNameMapping=TCM Released:RELEASED,ENG4_PrototypeLock:PROTOLOCK")

                'Write contents back to the file
                Try
                    File.WriteAllLines(oFilename, lst)
                    Console.WriteLine("Added default entry for system name VS. display name mapping to the Define_SolidEdge_Properties_ForWorkflow_ToSync.ini file.  PLEASE edit appropriately!")
                    LogFiletxtStream.WriteLine("Added default entry for system name VS. display name mapping to the Define_SolidEdge_Properties_ForWorkflow_ToSync.ini file.  PLEASE edit appropriately!")
                Catch ex As Exception
                    Console.WriteLine("Error updating the Define_SolidEdge_Properties_ForWorkflow_ToSync.ini file", " " + ex.Message)
                    LogFiletxtStream.WriteLine("Error updating the Define_SolidEdge_Properties_ForWorkflow_ToSync.ini file " + ex.Message)
                    LogFiletxtStream.WriteLine("Add the following lines to the fileand edit appropriately: " + oFilename)
                    LogFiletxtStream.WriteLine("# provide a map For potential system names passed by the TCRS handler To be replaced With desired display name.  key pair seperated by comma For multiple key pairs.  PLEASE edit appropriately!")
                    LogFiletxtStream.WriteLine("System-DisplayNameMapping=TCM Released:RELEASED,ENG4_PrototypeLock:PROTOLOCK")
                End Try
            End If

        Catch ex As Exception
            Console.WriteLine("Error processing file " + oFilename + " to see if new arguments have already been added for date conversion and system name vs display " + ex.Message)
            LogFiletxtStream.WriteLine("Error processing file " + oFilename + " to see if new arguments have already been added for date conversion and system name vs display " + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Sorts each uncommented INI line into one of four kinds, tested in this order: the
    ''' status-property key, the display-name map, the date flag, or a general switch=property
    ''' entry. Keys are found anywhere in the line, ignoring case, but values are cut at a fixed
    ''' offset, so each key is expected at the start of its line. Returns "success", or "error" when
    ''' opening or parsing throws, and then the lines after the failing one are not read.
    ''' </summary>
    Public Function readINI(ByVal oFilename As String) As String
        '*****************************************************************************
        ' Read the INI file and store properties and values
        '*****************************************************************************
        Dim strLineNumber As Integer
        Dim strPropertyName, strValue As String
        Dim InfoFile As Scripting.Interop.TextStream = Nothing
        Dim strTmp As String = ""        ' Current temp line
        Dim strKey, strMidValue As String
        Dim intResult As Integer
        Dim i, intValue As Integer
        If FSO Is Nothing Then
            FSO = CType(CreateObject("Scripting.FileSystemObject"),  _
                            Scripting.Interop.FileSystemObject)
        End If

        Try
            InfoFile = FSO.OpenTextFile(oFilename, Scripting.Interop.IOMode.ForReading, False, Scripting.Interop.Tristate.TristateUseDefault)
            Do Until InfoFile.AtEndOfStream
                strTmp = InfoFile.ReadLine
                'dont process if this line starts with a #
                If Mid(strTmp, 1, 1) <> "#" _
                              AndAlso strTmp <> String.Empty Then   '' Make sure that we're not at a comment line
                    '***************************Start process record
                    intResult = InStr(strTmp, "SELinkedStatusPropertyName=", CompareMethod.Text)
                    If intResult <> 0 Then
                        ' Example: "SELinkedStatusPropertyName=Status" sets the name to "Status";
                        ' the whole line is also kept as a switch=property entry.
                        strInputSEStatuspropertyName = Mid(strTmp, Len("SELinkedStatusPropertyName=") + 1, Len(strTmp))
                        intResult = InStr(strTmp, "=", CompareMethod.Text)
                        If intResult <> 0 Then
                            If Not arrayPropUserNames.Contains(strTmp) Then
                                arrayPropUserNames.Add(strTmp)
                            End If
                            If Not arrayinputPropertySwitches.Contains(Mid(strTmp, 1, intResult)) Then
                                arrayinputPropertySwitches.Add(Mid(strTmp, 1, intResult))
                            End If

                        End If
                    Else
                        intResult = InStr(strTmp, "System-DisplayNameMapping=", CompareMethod.Text)
                        If intResult <> 0 Then
                            strTmp = Mid(strTmp, Len("System-DisplayNameMapping=") + 1, Len(strTmp))
                            ' Example: "System-DisplayNameMapping=In Work:WIP,Done:REL" gives keys
                            ' "IN WORK" and "DONE"; both branches below add pairs the same way. A
                            ' pair with no colon, or a key already present, throws and ends
                            ' reading with "error".
                            Dim astrList() As String = strTmp.Split(",")
                            'only one pair exists
                            If astrList.Length() = 1 Then
                                Dim astrPair = astrList(0).Split(":")
                                ReplacementStrings.Add(astrPair(0).ToUpper(), astrPair(1).ToUpper) 'add the pair as key value pair
                            Else    'multiple pairs exist
                                For intValue = 0 To astrList.Length() - 1
                                    Dim astrPair = astrList(intValue).Split(":")
                                    ReplacementStrings.Add(astrPair(0).ToUpper(), astrPair(1).ToUpper)  'add the pair as key value pair
                                Next
                            End If

                        Else
                            intResult = InStr(strTmp, "ConvertDatePropertyToDateType=", CompareMethod.Text)
                            If intResult <> 0 Then
                                ' Only TRUE or FALSE, in any case, change the flag; any other text
                                ' keeps its current value, which starts as False.
                                If Mid(strTmp, Len("ConvertDatePropertyToDateType=") + 1, Len(strTmp)).ToUpper() = "TRUE" Then
                                    blnMakeDateType = True
                                ElseIf Mid(strTmp, Len("ConvertDatePropertyToDateType=") + 1, Len(strTmp)).ToUpper() = "FALSE" Then
                                    blnMakeDateType = False
                                End If

                            Else
                                ' Any other line with an "=" is a switch=property entry:
                                ' "-desc=Title" adds the line to arrayPropUserNames and "-desc="
                                ' to arrayinputPropertySwitches, and exact duplicates are skipped.
                                intResult = InStr(strTmp, "=", CompareMethod.Text)
                                If intResult <> 0 Then
                                    If Not arrayPropUserNames.Contains(strTmp) Then
                                        arrayPropUserNames.Add(strTmp)
                                    End If
                                    If Not arrayinputPropertySwitches.Contains(Mid(strTmp, 1, intResult)) Then
                                        arrayinputPropertySwitches.Add(Mid(strTmp, 1, intResult))
                                    End If

                                End If
                            End If

                        End If

                    End If


                    '***************************End Process Record
                End If                                   '' Not a comment line?
                strTmp = String.Empty                    '' Clear it out
            Loop
            InfoFile.Close()
            If Marshal.IsComObject(InfoFile) Then Marshal.ReleaseComObject(InfoFile)
            Return ("success")
        Catch ex As Exception
            Return ("error")
        End Try
    End Function
    ''************************************************************************
    Public Function parseSEPropertyInformation(ByVal strSwitch As String) As String
        '************************************************************************
        Dim intResult As Integer = 0
        ' Finds the first stored argument that contains strSwitch, appends the text after its
        ' first "=" to arrayPropUserValues and returns the whole argument, or "NOT_FOUND" when
        ' none matches. Example: switch "-desc=" and argument "-desc=Bracket" append "Bracket". It
        ' is a substring test, so a switch also matches when it is only part of a longer argument.
        Dim intLength As Integer = 0
        Dim strtmp, strYN, strValue As String
        Dim i As Integer = 0

        strtmp = ""
        intLength = StoredCommandLineArguments.Count - 1
        For i = 0 To intLength
            strtmp = StoredCommandLineArguments.Item(i).ToString
            If InStr(strtmp, strSwitch) <> 0 Then
                intResult = InStr(strtmp, "=")
                strValue = Mid(strtmp, intResult + 1, Len(strtmp))
                arrayPropUserValues.Add(Mid(strtmp, intResult + 1, Len(strtmp)))
                intResult = 0
                ' intResult was reset to 0 just above, so this Mid returns the whole argument,
                ' which the caller compares with "NOT_FOUND".
                strYN = Mid(strtmp, intResult + 1, Len(strtmp))
                Return strYN
            End If

        Next
        strYN = "NOT_FOUND"
        Return strYN

    End Function
    ''' <summary>
    ''' Scans the raw args instead of the stored list and appends the whole matching argument,
    ''' switch included, to arrayPropUserValues. On a match it returns strYN, which is still Nothing
    ''' there; otherwise it returns "NOT_FOUND".
    ''' </summary>
    Public Function parseSEPropertyInformation1(ByVal strSwitch As String) As String
        '************************************************************************
        Dim intResult As Integer = 0
        Dim strtmp, strYN As String
        Dim i As Integer = 0
        Dim strValue As String

        strtmp = ""
        For i = 0 To argCount - 1
            strtmp = args.Item(i).ToString
            If InStr(strtmp, strSwitch) <> 0 Then
                intResult = InStr(strtmp, "=")
                arrayPropUserValues.Add(strtmp)
                intResult = 0
                Return strYN
            End If

        Next
        strYN = "NOT_FOUND"
        Return strYN

    End Function
    ''' <summary>
    ''' Uses the same sheet loop, file naming, delete-first step and COM clean-up as
    ''' MakeEachWorkingSheetActiveAndConvertIt, but each activated sheet is written through
    ''' objSEApp.ActiveWindow as an image, not through SaveAs on the document. Returns False at the
    ''' first failure and True otherwise.
    ''' </summary>
    Public Function MakeEachWorkingSheetActiveAndSaveAsImageIt(ByVal objdoc As SolidEdge.Draft.Interop.DraftDocument) As Boolean

        Dim objsheets As SolidEdge.Draft.Interop.Sheets
        Dim objsheet As SolidEdge.Draft.Interop.Sheet
        Dim SolidEdgeFileName As String
        Dim strFileName, strSheetName, strExportedName As String


        Try
            objsheets = objdoc.Sheets
            For i As Integer = 1 To objsheets.Count
                objsheet = objsheets.Item(i)
                If objsheet.SectionType = 0 Then
                    objsheet.Activate()
                    strFileName = Mid(strOutputFilename, 1, Len(strOutputFilename) - 4)
                    strSheetName = objdoc.ActiveSheet.Name
                    strExportedName = strFileName + "_" + strSheetName + "." + LCase(strExportAs)

                    Try
                        If FSO Is Nothing Then
                            FSO = CType(CreateObject("Scripting.FileSystemObject"), Scripting.Interop.FileSystemObject)
                        End If
                        If FSO.FileExists(strExportedName) Then FSO.DeleteFile(strExportedName, True)
                    Catch ex As Exception
                        If Not objsheet Is Nothing AndAlso Marshal.IsComObject(objsheet) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheet)
                        End If
                        If Not objsheets Is Nothing AndAlso Marshal.IsComObject(objsheets) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheets)
                        End If
                        Return (False)
                    End Try

                    Try
                        'initially, objSEApp.ActiveWindow.SaveAsImage tests insisted that specifying Width and Height in the 
                        'method call to ActiveWindow.SaveAsImage caused an error: "0x8002000E Type mismatch"
                        ' introducing FitEx before calling SaveAsImage solved this weird problem
                        objSEApp.ActiveWindow.FitEx(SolidEdge.Draft.Interop.SheetFitConstants.igFitWorkingAndBackgroundGraphics)
                        ' dblWidth, dblHeight and intColorDepth are the values Main derived with
                        ' Val from -w=, -h= and -c=.
                        objSEApp.ActiveWindow.SaveAsImage(Filename:=strExportedName, Width:=dblWidth, Height:=dblHeight, Resolution:=lngResolution, ColorDepth:=intColorDepth)
                    Catch ex As Exception
                        If Not objsheet Is Nothing AndAlso Marshal.IsComObject(objsheet) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheet)
                        End If
                        If Not objsheets Is Nothing AndAlso Marshal.IsComObject(objsheets) Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheets)
                        End If
                        Return (False)
                    End Try
                End If
            Next

            If Not objsheet Is Nothing AndAlso Marshal.IsComObject(objsheet) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheet)
            End If
            If Not objsheets Is Nothing AndAlso Marshal.IsComObject(objsheets) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheets)
            End If
            Return (True)

        Catch ex As Exception
            If Not objsheet Is Nothing AndAlso Marshal.IsComObject(objsheet) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheet)
            End If
            If Not objsheets Is Nothing AndAlso Marshal.IsComObject(objsheets) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objsheets)
            End If
            Return (False)

        End Try

    End Function


    ''' <summary>
    ''' Fully releases obj with FinalReleaseComObject, which drops every reference count on its
    ''' runtime wrapper, then runs two collect-and-wait rounds like CleanUpMemory. If the release
    ''' throws, for example for an object that is not a COM object, the collections still run;
    ''' setting obj to Nothing there clears only this ByVal parameter.
    ''' </summary>
    Sub Garbage_Collect(ByVal obj As Object)

        Try
            If Not obj Is Nothing Then Marshal.FinalReleaseComObject(obj)
            GC.Collect(GC.MaxGeneration)
            GC.WaitForPendingFinalizers()
            GC.Collect(GC.MaxGeneration)
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            obj = Nothing
            GC.Collect(GC.MaxGeneration)
            GC.WaitForPendingFinalizers()
            GC.Collect(GC.MaxGeneration)
            GC.WaitForPendingFinalizers()
        End Try

    End Sub

End Module
