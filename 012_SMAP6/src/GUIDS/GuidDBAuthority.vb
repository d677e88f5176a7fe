' Settles category, property, part and custom GUIDs against a GUID database reached through a
' GuidDBClient, reusing stored GUIDs where names match and creating new ones otherwise. Category
' and property lookups go through the language rows of the passed table. They check the stored
' property list or the standard-ID status and write the accepted GUID back for the languages. Each
' Assign method ends in the base CheckAndAssign with the chosen GUID and an error detail, and
' returns its Boolean. NewCatNameException is thrown when a category name change is cancelled.
Imports SMAP6.GUIDS
Imports AlleVia.Common
Imports AlleVia.Common.Streams.Datasets
Imports AlleVia.Common.Streams
Imports SMAP6.Base


Namespace GUIDS
Public Class GuidDBAuthority
    Inherits GuidAuthority

    ''' <summary>
    ''' Client used for every database lookup and write in this class; it is set once in the
    ''' constructor.
    ''' </summary>
    Protected gdbc As GuidDBClient

    Public Overrides ReadOnly Property Type() As Base.GUID_AUTHORITY
        Get
            Return Base.GUID_AUTHORITY.GUID_DB
        End Get
    End Property

    ''' <summary>
    ''' With bSearchMode True, a category or property missing from the database throws
    ''' GuidNotFoundException instead of getting a new GUID, and AssignCatGUID skips its SetCategory
    ''' writes.
    ''' </summary>
    Public Sub New(ByVal gdbc As GuidDBClient, Optional ByVal bSearchMode As Boolean = False)
        Me.gdbc = gdbc
        Me.bSearchMode = bSearchMode
    End Sub

    ''' <summary>
    ''' 1st pass = validate
    ''' 2nd pass = save
    ''' </summary>
    Public Overrides Function AssignCatGUID(ByVal lang As InfoDataSet.LangInfoDataTable, ByVal guidChar() As String, ByVal partVer As AlleVia.Common.SmapVersion, ByRef guidCat As String) As Boolean
        ' First we check the catpath-guid from dbguids. If it exist we'll check
        ' if the namelist is the same on both sides (incl amount c/o no of properties).

        Dim sCatPathGuid As String = "#" 'ensures a dbguid with property-change
        ' The GUID comes from the first language row whose path GetCatGUID resolves without
        ' throwing. sCatPath holds the first row's path, replaced by the DbLanguage row's path if
        ' that row is reached before the loop exits.
        Dim g As InfoDataSet.LangInfoRow
        Dim sCatPath As String = ""
        For Each g In lang
            If Len(sCatPath) < 1 _
                Or g.iLangID = Core.DbLanguage Then
                sCatPath = g.strCatPath
            End If
            Try
                sCatPathGuid = gdbc.GetCatGUID(FileServer.TrimSlash(g.strCatPath), g.iLangID)
                Exit For
            Catch
            End Try
        Next

        Dim sCatPathGuidKeep As String = sCatPathGuid
        Dim sCatPathGuidNew As String
        Dim iCatID As Integer = -1
        Dim iElmt As Integer

        ' When nothing was found, sCatPathGuid becomes a fresh GUID used as fallback on a property
        ' mismatch. When a GUID was found, it becomes Nothing so that a mismatch ends in
        ' ChangeCatNameGuidException.
        If _
            sCatPathGuid = "#" _
            Then
            ' no guid could be found, return a new one
            If bSearchMode Then
                Throw New GuidNotFoundException(GUID_TYPE.CAT)
            End If

            If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidCat) Then
                sCatPathGuidNew = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
            Else
                ' A non-empty guidCat that the database already knows goes through NewCatName, and
                ' a Cancel set on the args aborts with NewCatNameException.
                If gdbc.HasCatGUID(guidCat) Then 'guid available, but may be pointing to an other Cat
                    Dim a As New CatNameEventArgs(sCatPath, guidCat)
                    NewCatName(a)
                    If a.Cancel Then Throw New NewCatNameException("'" & sCatPath & "' [" & guidCat & "]")
                End If
                sCatPathGuidNew = guidCat
            End If

            sCatPathGuid = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
        Else
            sCatPathGuidNew = sCatPathGuid
            sCatPathGuid = Nothing 'we reuse this for the "settings deviated"-flag
        End If

        Dim sErrPath As String = ""
        ' we've got a sCatPathGuidNew, check for properties
        iCatID = gdbc.GetCatID(sCatPathGuidNew, partVer.ToInteger)
        ' A negative iCatID means the category isn't stored for this version, so no property check
        ' is made.
        If iCatID >= 0 Then
            ' The stored list must have as many entries as guidChar; for example, 3 stored against
            ' 2 passed gives sErrPath "#3 x 2" and swaps in the fallback.
            Dim arActList() As String = gdbc.GetCatProps(iCatID)
            ' is the namelist the same?
            If arActList.Length <> guidChar.Length Then
                ' party
                sErrPath = "#" & arActList.Length & " x " & guidChar.Length
                sCatPathGuidNew = sCatPathGuid
                iCatID = -1
            End If
            If iCatID >= 0 Then

                ' can we tap the properties in this cat?
                For iElmt = 0 To guidChar.Length - 1
                    ' Each passed GUID must be in the stored list. A matched entry is blanked, so
                    ' a repeated GUID finds no second match, IndexOf gives -1 and the index
                    ' throws; stored {A,B} with passed {A,A} gives "!A".
                    Try
                        arActList(Array.IndexOf(arActList, guidChar(iElmt))) = ""
                    Catch ex As Exception
                        sErrPath = "!" & guidChar(iElmt)
                        sCatPathGuidNew = sCatPathGuid
                        Exit For
                    End Try
                Next
            End If
            ' Nothing here means the GUID came from the database and failed the check above.
            If sCatPathGuidNew Is Nothing Then
                'Properties mismatch so we're considering whether to change the Cat-Name
                Throw New ChangeCatNameGuidException(GUID_TYPE.CAT, sCatPathGuidKeep & "; " & sErrPath)
            End If

            ' may fail in failover-settings
            iCatID = gdbc.GetCatID(sCatPathGuidNew, partVer.ToInteger)
            ' The check is repeated on the GUID now chosen, but a mismatch here creates another
            ' new GUID instead of throwing, leaving iCatID at -1.
            If iCatID >= 0 Then
                arActList = gdbc.GetCatProps(iCatID)

                ' is the namelist the same?
                If iCatID >= 0 AndAlso _
                    arActList.Length <> guidChar.Length Then
                    ' party
                    sErrPath = "#" & arActList.Length & " x " & guidChar.Length
                    sCatPathGuidNew = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
                    iCatID = -1
                End If
                If iCatID >= 0 Then

                    ' can we tap the properties in this cat?
                    For iElmt = 0 To guidChar.Length - 1
                        Try
                            arActList(Array.IndexOf(arActList, guidChar(iElmt))) = ""
                        Catch ex As Exception
                            sErrPath = "!" & guidChar(iElmt)
                            sCatPathGuidNew = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
                            iCatID = -1
                            Exit For
                        End Try
                    Next
                End If
            End If
        End If

        ' Stores the property list and final GUID for each language row with a non-blank path.
        If Not bSearchMode Then
            ' ok (or error is unknown)
            For Each g In lang
                If Trim(g.strCatPath) <> "" Then
                    gdbc.SetCategory( _
                                guidChar, _
                                FileServer.TrimSlash(g.strCatPath), _
                                g.iLangID, _
                                sCatPathGuidNew, _
                                partVer.ToInteger)
                End If
            Next
        End If

        ' The last argument stays empty when the property checks passed.
        Return CheckAndAssign( _
                    guidCat, _
                    sCatPathGuidNew, _
                    GUID_TYPE.CAT, _
                    sErrPath)
    End Function

    Public Overrides Function AssignCharGUID(ByVal lang As PropertyDataSet.LangDataTable, ByVal iProp As Integer, ByVal nPropClass As PROP_CLASS, ByVal nUnitClass As UNIT_CLASS, ByRef guidChar As String) As Boolean
        ' "#" means no GUID came from the database; it is one character long, which the Len(...) >
        ' 1 tests rely on to tell it from a real result.
        Dim sCharGuidDb As String = "#"
        Dim [char] As PropertyDataSet.LangRow
        Dim sCharName As String = ""
        Dim sAuthority As String
        ' The English row is tried first, and a lookup failure counts as no row.
        Try
            [char] = lang.FindByiPropiLangID(iProp, AlleVia.Common.Language.English)
        Catch ex As Exception
            [char] = Nothing
        End Try

        If [char] IsNot Nothing Then
            If Len(sCharName) < 1 _
                Or [char].iLangID = Core.DbLanguage Then
                sCharName = [char].strName
            End If
            Try
                sCharGuidDb = gdbc.GetPropGUID([char].strName, nPropClass, [char].iLangID, nUnitClass)
            Catch
            End Try
            ' A database GUID that isn't a standard ID clears the row, so all languages are
            ' checked below for agreement.
            If _
                Len(sCharGuidDb) > 1 _
                AndAlso Not gdbc.IsStdID(gdbc.GetPropID(sCharGuidDb)) _
                Then [char] = Nothing
        End If

        ' All languages are also searched when nothing was found and the passed GUID isn't a
        ' standard ID.
        If [char] Is Nothing _
            OrElse (sCharGuidDb = "#" _
                AndAlso Not gdbc.IsStdID(gdbc.GetPropID(guidChar))) _
            Then
            ' try other languages
            Dim chars As DataRow() = lang.Select("iProp=" & iProp)

            For Each [char] In chars
                If Len(sCharName) < 1 _
                    Or [char].iLangID = Core.DbLanguage Then
                    sCharName = [char].strName
                End If

                Dim sTst As String = "#"
                Try
                    sTst = gdbc.GetPropGUID([char].strName, nPropClass, [char].iLangID, nUnitClass)
                Catch
                End Try

                ' The first real result is kept. A later language giving a different GUID throws
                ' GuidMergeException naming both GUIDs, the language symbol and the name.
                If sCharGuidDb = "#" Then
                    sCharGuidDb = sTst
                ElseIf _
                    Len(sTst) > 1 _
                    AndAlso sTst <> sCharGuidDb _
                    Then
                    Throw New GuidMergeException(GUID_TYPE.PROP, sCharGuidDb & " x " & sTst & " [" & AlleVia.Common.LRS.LangToSymbol([char].iLangID) & ": " & [char].strName & "]")
                End If
            Next
        End If

        ' NewChar receives the chosen name, and cancelling it or being in search mode throws
        ' GuidNotFoundException.
        If sCharGuidDb = "#" Then
            ' no guid could be found, return a new one (deliver for 1st and 2nd pass)
            Dim a As New NewCharEventArgs(sCharName)
            NewChar(a)
            If a.Cancel _
                Or bSearchMode Then
                Throw New GuidNotFoundException(GUID_TYPE.PROP)
            End If

            If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidChar) Then
                sAuthority = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
            Else
                sAuthority = guidChar
            End If
        Else
            sAuthority = sCharGuidDb
        End If

        ' check availability
        If Not gdbc.IsStdID(gdbc.GetPropID(sAuthority)) Then
            ' update dbguids for various languages
            Dim chars As DataRow() = lang.Select("iProp=" & iProp)

            ' A GUID that isn't a standard ID is written back for each language row with a
            ' non-blank name, even when it came from the database.
            For Each [char] In chars
                If Trim([char].strName) <> "" Then
                    gdbc.SetProperty([char].strName, [char].iLangID, sAuthority, nUnitClass, nPropClass)
                End If
            Next
        End If

        Return CheckAndAssign( _
                    guidChar, _
                    sAuthority, _
                    GUID_TYPE.CHARACT, _
                    "#" & iProp)
    End Function

    ''' <summary>
    ''' No database lookup is made: a non-empty guidPart is kept and an empty one is replaced by a
    ''' new GUID.
    ''' </summary>
    Public Overrides Function AssignPartGUID(ByVal guidCat As String, ByVal partVer As AlleVia.Common.SmapVersion, ByRef guidPart As String) As Boolean
        ' trust the guid that is provided
        Dim sAuthority As String
        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidPart) Then
            sAuthority = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
        Else
            sAuthority = guidPart
        End If
        Dim sErr As String = ""
        Return CheckAndAssign( _
                    guidPart, _
                    sAuthority, _
                    GUID_TYPE.PART, _
                    sErr)
    End Function


    Public Overrides Function AssignCustomGUID(ByVal strName As String, ByRef guidCustom As String) As Boolean
        Dim sGuidDb As String = "#" ' deliver for 1st and 2nd pass

        Dim sAuthority As String

        ' A failed lookup leaves "#", which falls back to the passed GUID or a new one.
        Try
            sGuidDb = gdbc.GetCustomGUID(strName)
        Catch
        End Try

        If sGuidDb = "#" Then
            If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidCustom) Then
                sAuthority = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
            Else
                sAuthority = guidCustom
            End If
        Else
            sAuthority = sGuidDb
        End If

        ' ok (or error is unknown)
        gdbc.SetCustom(strName, sAuthority)

        ' SetCustom has already run whatever bSearchMode is, and the result is checked under
        ' GUID_TYPE.PROP.
        Return CheckAndAssign( _
                    guidCustom, _
                    sAuthority, _
                    GUID_TYPE.PROP, _
                    "")
    End Function
End Class

''' <summary>
''' Thrown by AssignCatGUID when NewCatName is cancelled; the message is the quoted category path
''' followed by the GUID in brackets.
''' </summary>
Public Class NewCatNameException
    Inherits AlleVia.Common.MultiLangException

    Public Sub New(ByVal det As String)
        MyBase.New(det)
    End Sub

End Class
End Namespace
