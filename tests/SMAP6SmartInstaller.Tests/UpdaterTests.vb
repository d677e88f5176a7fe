Imports System.Reflection
Imports SMAP6.SmartInstaller

''' <summary>
''' Updater: here every licence is refused, so Update stops at its licence check; the install
''' behind the check (delivery databases attached, documents chosen and installed) is called
''' directly.
''' </summary>
<Collection("Settings")>
Public Class UpdaterTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    Private ReadOnly m_Delivery As Delivery

    Public Sub New(ByVal server As SqlServerFixture)
        m_Delivery = New Delivery(server.Server)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Delivery.Delete()
    End Sub

    Private Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args As Object()) As Object
        Return GetType(Updater).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    <Fact>
    Public Sub AddAndUpdateAll_WithoutLicenceChangesNothing()
        Dim upd As New Updater(New List(Of String) From {m_Delivery.MdfPath})
        Assert.False(upd.AddAndUpdateAll())
        Assert.Equal({"Bolt M8", "Old Bolt"}, Delivery.Installed().Keys.OrderBy(Function(s) s).ToArray)
    End Sub

    <Fact>
    Public Sub Install_BehindTheLicenceCheckAddsAndUpdatesEveryDeliveredCategory()
        Dim upd As New Updater(New List(Of String) From {m_Delivery.MdfPath}, "xse220_" & SMAP6.Base.Settings.DBName)
        Assert.True(CBool(CallPrivate(upd, "CheckDDBContent")))
        Dim oDB As New SmartInstallerDB(New List(Of String) From {m_Delivery.MdfPath}, SMAP6.Base.Settings.DBServer, "xse220_" & SMAP6.Base.Settings.DBName, "sa", "smap")
        Try
            ' as Update sets them for AddAndUpdateAll
            For Each cat As SmartInstallerDB.Category In oDB.Categories.Values
                cat.SetByUser = True
                cat.InstallationType = SmartInstallerDB.CatToInstal.UpdateAdd
            Next
            Assert.True(CBool(CallPrivate(upd, "Instalation", oDB)))
        Finally
            oDB.Dispose()
        End Try
        Dim parts As Dictionary(Of String, Integer) = Delivery.Installed()
        Assert.Equal({"Bolt M10", "Bolt M8", "Pin 6"}, parts.Keys.OrderBy(Function(s) s).ToArray)
        Assert.Equal(Delivery.V2.ToInteger, parts("Bolt M8"))
    End Sub
End Class
