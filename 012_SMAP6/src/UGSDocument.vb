''' <summary>
''' A StdDocument whose constructors only pass their arguments to the base and whose DB_Write and
''' DB_Write_PropVals overrides are empty, so calling them writes nothing.
''' </summary>
Public Class UGSDocument : Inherits SMAP6.Document.StdDocument

#Region "Code executed From UGS NX CUstom Commands"


    Friend Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal PropDef As SMAP6.Base.I_PropArray)
        MyBase.New(PropDef)

    End Sub

    Public Sub New(ByVal aFilepath As String)
        MyBase.New(aFilepath)


    End Sub

    Public Sub New(ByVal aFilepath As String, ByVal PropDef As SMAP6.Base.I_PropArray)
        MyBase.New(aFilepath, PropDef)

    End Sub

    Friend Overrides Sub DB_Write()

    End Sub


    Public Overrides Sub DB_Write_PropVals()

    End Sub

#End Region


End Class
