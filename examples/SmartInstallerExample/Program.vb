Imports SMAP6.Base

''' <summary>
''' The database administration tool's part: it loads the machine's settings, sets the installed
''' database and the delivery databases from its arguments and shows the SmartInstaller dialog.
''' SmartInstallerExample server database user password delivery.mdf [delivery.mdf ...]
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 5 Then
            Console.Error.WriteLine("SmartInstallerExample <server> <installed database> <user> <password> <delivery.mdf> [<delivery.mdf> ...]")
            Return 1
        End If
        Settings.LoadSettings(New Licensing.LicenseClient)
        Application.EnableVisualStyles()
        Using frm As New SMAP6.SmartInstaller.frmMain(False, "")
            frm.DBServer = args(0)
            frm.DBName = args(1)
            frm.DBUser = args(2)
            frm.DBPwd = args(3)
            frm.DeliveryDBPaths = args.Skip(4).ToList
            Console.WriteLine(frm.ShowDialog())
        End Using
        Return 0
    End Function
End Module
