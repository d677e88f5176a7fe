Imports SMAP6.Base.Cad

''' <summary>Part files for the tests: empty parts made by the CAD stand-in.</summary>
Friend Module Parts
    Public Sub NewPartFile(ByVal path As String)
        Dim standIn As Type = GetType(SolidEdge.StandIn.Application) 'loads the stand-in, so CreateObject finds it
        Dim app As Object = CreateObject(CADClient.PROG_ID)
        Dim doc As Object = app.Documents.Add("SolidEdge.PartDocument")
        doc.SaveAs(path)
        doc.Close(False)
    End Sub
End Module
