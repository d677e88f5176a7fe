' Groups eight management properties, each wrapped in its own SmapManagProperty and named by a
' private constant. The constructor creates them all and sets their starting values from the
' status resolver, fixed zeros, file names, the extension and a fresh GUID. KeepAllValues passes
' KeepValue to every one, and SMAPManagementProperties returns them as a list in a fixed order.
Option Strict On
Option Explicit On

Imports AlleVia.Common.Streams
Imports SMAP6.Base
Namespace Document
    Public Class SmapManagProperties

        ''' <summary>
        ''' Defaults to True and is only stored and returned here.
        ''' </summary>
        Private bWriteImmediately As Boolean = True
        Private pStatus As SmapManagProperty
        Private pRevision As SmapManagProperty
        Private pVersion As SmapManagProperty
        Private pOriginDoc As SmapManagProperty
        Private pParentDoc As SmapManagProperty
        Private pEXT As SmapManagProperty
        Private pSAPFlag As SmapManagProperty
        Private pUserGUID As SmapManagProperty

        ''' <summary>
        ''' These names are passed to the SmapManagProperty constructors and identify each property.
        ''' </summary>
        Private Const sStatus As String = "Status"
        Private Const sRevision As String = "Revision"
        Private Const sVersion As String = "Version"
        Private Const sOriginDoc As String = "OriginDoc"
        Private Const sParentDoc As String = "ParentDoc"
        Private Const sEXT As String = "EXT"
        Private Const sSAPFlag As String = "SAP_NO_CHECKIN_FLAG"
        Private Const sUserGUID As String = "UserGUID"


        ''' <summary>
        ''' Builds a new ArrayList on every call in the order Status, Revision, Version, OriginDoc,
        ''' ParentDoc, EXT, SAP flag, UserGUID, so changes to the list do not affect this object.
        ''' </summary>
        Public ReadOnly Property SMAPManagementProperties As System.Collections.ArrayList
            Get
                Dim oRV As New ArrayList

                oRV.Add(Status)
                oRV.Add(Revision)
                oRV.Add(Version)
                oRV.Add(OriginDocument)
                oRV.Add(ParentDocument)
                oRV.Add(EXT)
                oRV.Add(SAPFlag)
                oRV.Add(UserGUID)
                Return oRV
            End Get
        End Property

        Public Property WriteImmediately As Boolean
            Get
                Return Me.bWriteImmediately
            End Get
            Set(bWriteImmediately As Boolean)
                Me.bWriteImmediately = bWriteImmediately
            End Set
        End Property

        Public ReadOnly Property Status As SmapManagProperty
            Get
                Return pStatus
            End Get
        End Property
        Public ReadOnly Property Revision As SmapManagProperty
            Get
                Return pRevision
            End Get
        End Property
        Public ReadOnly Property Version As SmapManagProperty
            Get
                Return pVersion
            End Get
        End Property
        Public ReadOnly Property OriginDocument As SmapManagProperty
            Get
                Return pOriginDoc
            End Get
        End Property
        Public ReadOnly Property ParentDocument As SmapManagProperty
            Get
                Return pParentDoc
            End Get
        End Property
        Public ReadOnly Property EXT As SmapManagProperty
            Get
                Return pEXT
            End Get
        End Property
        Public ReadOnly Property SAPFlag As SmapManagProperty
            Get
                Return pSAPFlag
            End Get
        End Property
        Public ReadOnly Property UserGUID As SmapManagProperty
            Get
                Return pUserGUID
            End Get
        End Property



        ''' <summary>
        ''' All eight properties must exist before the values below are set, because each setter
        ''' call goes through the read-only property getters.
        ''' </summary>
        Sub New(Optional ByVal eSuffix As TemplateSuffixes = TemplateSuffixes.None)

            pStatus = New SmapManagProperty(sStatus)
            pRevision = New SmapManagProperty(sRevision)
            pVersion = New SmapManagProperty(sVersion)
            pOriginDoc = New SmapManagProperty(sOriginDoc)
            pParentDoc = New SmapManagProperty(sParentDoc)
            pEXT = New SmapManagProperty(sEXT)
            pSAPFlag = New SmapManagProperty(sSAPFlag)
            pUserGUID = New SmapManagProperty(sUserGUID)

            ' A new document starts in the InWork status, with revision and version both at "0".
            Status.SetValue(StatusResolver.GetStatus(Base.STATUS.InWork))
            Revision.SetValue("0")
            Version.SetValue("0")
            OriginDocument.SetByNewFileName()
            ' eSuffix picks which template file name the parent is taken from; the default is
            ' None.
            ParentDocument.SetByTemplateFileName(eSuffix)
            EXT.SetByExtension()
            ' Set through ChangeValue, unlike the other properties, which use SetValue or the
            ' SetBy helpers.
            SAPFlag.ChangeValue("0")
            ' A fresh GUID is made for every instance, so no two instances start with the same
            ' UserGUID.
            UserGUID.SetValue(AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid))


        End Sub


        ''' <summary>
        ''' Calls KeepValue on all eight properties, in the same order as the list.
        ''' </summary>
        Sub KeepAllValues()

            Status.KeepValue()
            Revision.KeepValue()
            Version.KeepValue()
            OriginDocument.KeepValue()
            ParentDocument.KeepValue()
            EXT.KeepValue()
            SAPFlag.KeepValue()
            UserGUID.KeepValue()

        End Sub


    End Class


End Namespace
