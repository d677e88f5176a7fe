Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Base.Cad
Imports Xunit

''' <summary>File properties of a part through the CAD stand-in.</summary>
Public Class CADClientTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh part path per test instance, so tests don't share one part file.
    ''' </summary>
    Private ReadOnly part As String = IO.Path.Combine(IO.Path.GetTempPath(), "smap6-cad-" & Guid.NewGuid.ToString("N") & ".par")
    Private ReadOnly cad As New CADClient

    Public Sub New()
        Dim standIn As Type = GetType(SolidEdge.StandIn.Application) 'loads the stand-in, so CreateObject finds it
        ' The client connects first; then a separate application instance creates, saves and
        ' closes an empty part and quits, so every test starts from a saved part with no values.
        cad.Connect(False)
        Dim app As Object = CreateObject(CADClient.PROG_ID)
        Dim doc As Object = app.Documents.Add("SolidEdge.PartDocument")
        doc.SaveAs(part)
        doc.Close(False)
        app.Quit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The client quits before the part is deleted.
        cad.Quit()
        If IO.File.Exists(part) Then IO.File.Delete(part)
    End Sub

    <Fact>
    Public Sub WrittenFilePropertiesReadBack()
        Dim pm As New PropList
        ' One value of each class: standard, CAD and custom.
        pm.NewStd(FILE_ID.strTitle, "Hexagon screw M8x40")
        pm.NewCad(CAD_ID.strDocumentNumber, "ISO 4017")
        pm.NewCustom("Norm", "ISO 4017")
        ' The third argument decides whether values already in the file are overwritten; here it
        ' is True, while the test that keeps "first" writes with False.
        Assert.True(cad.WriteAllProps(part, pm, True, False))

        Dim back As New PropList
        Assert.True(cad.ReadAllProps(back, part, True, True))
        Assert.Equal("Hexagon screw M8x40", back.Value(FILE_ID.strTitle))
        ' CAD values are read back under Core.PropCadStart plus the CAD id, the same offset NewCad
        ' stores them under.
        Assert.Equal("ISO 4017", back.Value(Core.PropCadStart + CAD_ID.strDocumentNumber))
        Assert.Equal("ISO 4017", back.Custom("Norm"))
    End Sub

    <Fact>
    Public Sub MaterialListIsOfferedAndAMaterialIsWrittenToThePart()
        Assert.Contains("Steel", cad.GetMaterialList(True))
        ' The density comes back as text with its unit, not as a number.
        Assert.Equal("2700 kg/m^3", cad.GetMaterialValue("Aluminum", IM_HEADERS.DENS, True))
        cad.g_SetMaterial("Aluminum", part, True)

        Dim back As New PropList
        Assert.True(cad.ReadAllProps(back, part, True, True))
        Assert.Equal("Aluminum", back.Value(Core.PropCadStart + CAD_ID.strMaterial))
    End Sub

    <Fact>
    Public Sub ValueInTheFileIsKeptWithoutOverwrite()
        Dim pm As New PropList
        pm.NewStd(FILE_ID.strAuthor, "first")
        cad.WriteAllProps(part, pm, True, False)
        pm.NewStd(FILE_ID.strAuthor, "second")
        ' Written with False, the "second" value must not replace "first", which is already in the
        ' file.
        cad.WriteAllProps(part, pm, False, False)

        Dim back As New PropList
        cad.ReadAllProps(back, part, True, True)
        Assert.Equal("first", back.Value(FILE_ID.strAuthor))
    End Sub

    ''' <summary>
    ''' The property list the CAD client fills and writes (as SMAP6.Document.PropMan does):
    ''' values by property id, custom values by name, enumerated as PropValTwin.
    ''' </summary>
    Private Class PropList
        Implements I_PropMan
        ''' <summary>
        ''' Every property of every class lives in this one list.
        ''' </summary>
        Private ReadOnly twins As New List(Of PropValTwin)

        ''' <summary>
        ''' Put first removes any twin with the same class, id and name, so each property holds one
        ''' value: NewStd(strAuthor, "first") then NewStd(strAuthor, "second") leaves a single twin
        ''' with "second".
        ''' </summary>
        Private Sub Put(id As Integer, name As String, pc As PROP_CLASS, val As String)
            twins.RemoveAll(Function(t) t.SmapTyp = pc AndAlso t.Id_prop = id AndAlso t.Name = name)
            twins.Add(New PropValTwin With {.Id_prop = id, .Name = name, .SmapTyp = pc, .strVal = val})
        End Sub

        Public Sub NewStd(fid As FILE_ID, val As String)
            ' Standard properties are keyed by their FILE_ID and have no name.
            Put(fid, Nothing, PROP_CLASS.STANDARD, val)
        End Sub

        Public Sub NewCad(cid As CAD_ID, val As String)
            Put(Core.PropCadStart + cid, Nothing, PROP_CLASS.CAD, val)
        End Sub

        Public Sub NewCustom(name As String, val As String)
            ' Custom properties all share id 0 and are told apart only by name.
            Put(0, name, PROP_CLASS.CUSTOM, val)
        End Sub

        Public Sub Clear()
            twins.Clear()
        End Sub

        Public Function Value(id As Integer) As String
            ' Custom twins are skipped because they all carry id 0; Single throws when no value or
            ' more than one matches.
            Return twins.Single(Function(t) t.Id_prop = id AndAlso t.SmapTyp <> PROP_CLASS.CUSTOM).strVal
        End Function

        Public Function Custom(name As String) As String
            ' Matching by name alone finds only custom twins, because standard and CAD twins have
            ' no name.
            Return twins.Single(Function(t) t.Name = name).strVal
        End Function

        ''' <summary>
        ''' Enumerates the stored twins in the order they were added.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator
            Return twins.GetEnumerator
        End Function

        ''' <summary>
        ''' Every property class is reported as supported.
        ''' </summary>
        Public Function IsClassSupported(pc As PROP_CLASS) As Boolean Implements I_PropMan.IsClassSupported
            Return True
        End Function

        Public Sub Add(val As I_Value) Implements I_PropMan.Add
            ' This and the other members below throw NotSupportedException, so these tests pass
            ' only while the client never calls them.
            Throw New NotSupportedException
        End Sub

        Public Sub Add(id_doc As Integer, id_prop As Integer, numval As Double, strval As String, valfor As VAL_FORMAT) Implements I_PropMan.Add
            Throw New NotSupportedException
        End Sub

        Public Sub Add(id_doc As Integer, id_prop As Integer, minVal As Double, maxVal As Double, strval As String) Implements I_PropMan.Add
            Throw New NotSupportedException
        End Sub

        Public Function GetValue(id_prop As Integer) As I_Value Implements I_PropMan.GetValue
            Throw New NotSupportedException
        End Function

        Public Property Format As String Implements I_PropMan.Format

        Public Sub ReadFile(strPath As String) Implements I_PropMan.ReadFile
            Throw New NotSupportedException
        End Sub

        Public Sub WriteFile(strPath As String, Optional bOverWrite As Boolean = False) Implements I_PropMan.WriteFile
            Throw New NotSupportedException
        End Sub

        Public Function ToDataset() As DataSet Implements I_PropMan.ToDataset
            Throw New NotSupportedException
        End Function
    End Class
End Class
