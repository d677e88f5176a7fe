Namespace Document
    ''' <summary>
    ''' Liste für Prop-Manager in Smap-Umgebung
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmapManagProperty
        Private sName As String
        Private sValue As String
        Private sSuffix As String
        Private sOldValue As String
        Public Enum SMAPManagPropStates
            'Attribute is kept in document
            KeepValue
            'Change value to string 
            SetValue
            ' Attribute is removed
            Delete
            'Filename of template is used in the function
            SetByTemplate
            ' set File Name by data source
            SetByNew
            ' set Extension
            SetByExtension
            ' Increase ValueSet
            Increase
            ' Value should be changed to OldValue
            ChangeValue
        End Enum
        Readonly Property Name As String
            Get
                Name = sName
            End Get
        End Property
        Readonly Property Value As String
            Get
                Value = sValue
            End Get
        End Property
        Readonly Property State() As SMAPManagPropStates
            Get
                State = eState
            End Get
        End Property
        Readonly Property Suffix() As String
            Get
                Suffix = sSuffix
            End Get
        End Property
        ''' <summary>
        ''' Write-only. Only SetValueByOldOne reads it.
        ''' </summary>
        WriteOnly Property OldValue As String
            Set(value As String)
                sOldValue = value
            End Set
        End Property
        Private eState As SMAPManagPropStates

        ''' <summary>
        ''' Creates a new SMapmanage property.
        ''' </summary>
        ''' <param name="Name">Name of the property</param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal Name As String)
            ' A new property keeps its document value and has an empty Value. Suffix stays Nothing
            ' until SetByTemplateFileName runs.
            sName = Name
            sValue = ""
            eState = SMAPManagPropStates.KeepValue
        End Sub


        ''' <summary>
        ''' Keep the value in the document
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub KeepValue()
            eState = SMAPManagPropStates.KeepValue
        End Sub


        ''' <summary>
        ''' Set value of the document to the given value
        ''' </summary>
        ''' <param name="Value">New value of the property in the document</param>
        ''' <remarks></remarks>
        Public Sub SetValue(ByVal Value As String)
            sValue = Value
            eState = SMAPManagPropStates.SetValue
        End Sub


        ''' <summary>
        ''' define State to ChangeValue
        ''' </summary>
        ''' <param name="Value"></param>
        ''' <remarks></remarks>
        Public Sub ChangeValue(ByVal Value As String)
            ' Stores the value exactly as SetValue does. Only the state differs, so callers can
            ' tell the two apart.
            sValue = Value
            eState = SMAPManagPropStates.ChangeValue
        End Sub

        ''' <summary>
        ''' Remove the property from the document
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Delete()
            ' Like KeepValue and the SetBy methods, this changes only the state. A value stored
            ' earlier stays readable through Value.
            eState = SMAPManagPropStates.Delete
        End Sub

        ''' <summary>
        ''' Get filename according to the given template sufiix.
        ''' The syntax is [PropertyName]_[TemplateSuffixe].[Extension]
        ''' See TemplateSuffixes for a list of all posible suffixes.
        ''' </summary>
        ''' <param name="eSuffix">Suffix of the template file</param>
        ''' <remarks></remarks>
        Public Sub SetByTemplateFileName(eSuffix As TemplateSuffixes)
            eState = SMAPManagPropStates.SetByTemplate

            ' Suffixes are stored with a leading underscore, so Create gives "_cr". Any other
            ' member gives an empty suffix. The state has already been set either way.
            Select Case eSuffix
                Case TemplateSuffixes.Template
                    sSuffix = "_tp"
                Case TemplateSuffixes.Create
                    sSuffix = "_cr"
                Case TemplateSuffixes.Import
                    sSuffix = "_im"
                Case TemplateSuffixes.PlaceAndPlausibility
                    sSuffix = "_in"
                Case Else
                    sSuffix = ""
            End Select
        End Sub

        Public Sub SetByNewFileName()
            eState = SMAPManagPropStates.SetByNew
        End Sub

        Public Sub SetByExtension()
            eState = SMAPManagPropStates.SetByExtension
        End Sub
        ''' <summary>
        ''' increase ValueSet
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub IncreaseValue()
            eState = SMAPManagPropStates.Increase
        End Sub

        ''' <summary>
        ''' set value of OldValue
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetValueByOldOne()
            ' If OldValue was never set, Value becomes Nothing rather than an empty string. The
            ' state ends as SetValue, not ChangeValue.
            sValue = sOldValue
            eState = SMAPManagPropStates.SetValue
        End Sub
    End Class
End Namespace
