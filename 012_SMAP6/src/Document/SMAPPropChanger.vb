' Holds a property value together with its property class, unit class and unit, and converts
' between the stored fields and display text through UnitMan. SMAPValueDef keeps the inherited
' NumVal (slot 0, plus slot 1 for an interval's upper bound), StrVal and ValFormat. It reads and
' writes them by a variable type that comes from UnitClass, so the unit fields decide how a value
' is interpreted. SMAPPropMan looks values up by a property definition: on read it copies that
' definition's unit settings into the value, and on write it copies only the value fields back.
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base

Namespace Document
    Public Class SMAPValueDef
        Inherits ValueDef
        Public PropClass As PROP_CLASS = PROP_CLASS.EMPTY
        Public UnitClass As UNIT_CLASS = UNIT_CLASS.EMPTY
        Public Unit As Streams.UNIT
        Public CustomUnit As String = ""

        ''' <summary>
        ''' Type information comes from the property definition and the value from the value object;
        ''' the second numeric slot is copied on its own, and CustomUnit stays empty here.
        ''' </summary>
        Public Sub New(ByVal sd As I_SMAPProperty, ByVal sv As I_Value)
            MyBase.New()
            PropClass = sd.SmapType
            UnitClass = sd.UnitClass
            Unit = sd.Unit

            ValFormat = sv.ValFormat
            NumVal = sv.NumVal
            NumVal(1) = sv.NumVal(1)
            StrVal = sv.StrVal
        End Sub

        ''' <summary>
        ''' Derived from UnitClass only, so a unit change made through DisplayUnit also changes how
        ''' objValue reads and writes the stored fields.
        ''' </summary>
        Public ReadOnly Property VarType() As VAR_TYPE
            Get
                Return UnitMan.UnitClassVarType(UnitClass)
            End Get
        End Property
        Public ReadOnly Property DisplayType As String
            Get
                ' If UnitMan cannot name the type, the enum's own name is shown instead.
                Try
                    Return UnitMan.TypeToString(VarType)
                Catch
                    Return VarType.ToString
                End Try
            End Get
        End Property
        Public Property DisplayUnit() As String
            Get
                ' A custom unit has no UnitMan text, so the stored raw text is returned.
                If UnitClass = UNIT_CLASS.CUSTOM Then
                    Return CustomUnit
                Else
                    Return UnitMan.UnitToString(UnitClass, Unit)
                End If
            End Get
            Set(ByVal aString As String)
                ' Empty text clears both unit fields, so the next DisplayValue assignment
                ' takes its unit from the value text.
                If aString = "" Then
                    UnitClass = UNIT_CLASS.EMPTY
                    Unit = Streams.UNIT.EMPTY_UNIT
                    Exit Property
                End If

                ' "-" stands for an angle in radians and is not parsed.
                If aString = "-" Then
                    UnitClass = UNIT_CLASS.ANGLE
                    Unit = Streams.UNIT.RAD_UNIT
                    Exit Property
                End If

                Try
                    UnitMan.UnitFromString(aString, UnitClass, Unit)
                Catch ex As InvalidFractionException
                    Unit = Streams.UNIT.CUSTOM_UNIT
                    UnitClass = UNIT_CLASS.CUSTOM
                End Try

                ' Any parse that leaves Unit at CUSTOM_UNIT, including the caught exception, keeps the raw
                ' text as CustomUnit. DisplayUnit returns that text when UnitClass is U_CUSTOM.
                ' Other exceptions from UnitFromString propagate.
                If Unit = Streams.UNIT.CUSTOM_UNIT Then CustomUnit = aString

            End Set
        End Property

        Public Property DisplayValue() As String
            Get
                ' EMPTY means no property class and shows as empty text. SMAP and SMAPVAR are single
                ' values and SMAPINT is an interval; anything else throws.
                Select Case PropClass
                    Case PROP_CLASS.EMPTY
                        Return ""
                    Case PROP_CLASS.SMAP, PROP_CLASS.SMAPVAR
                        ' Booleans are shown as localized True/False text, with the "#"-prefixed
                        ' name as fallback text; if the lookup throws, the plain name is used.
                        If VarType = VAR_TYPE.BOOL Then
                            Try
                                Return Singleton(Of LRS).Instance(BOOL.ToString, "#" & BOOL.ToString)
                            Catch
                                Return BOOL.ToString
                            End Try
                        Else
                            ' COMMON format shows the raw StrVal; other formats format the typed
                            ' value in the current unit.
                            If ValFormat = VAL_FORMAT.COMMON Then
                                Return StrVal
                            Else
                                Return UnitMan.ValueToString(objValue, UnitClass, Unit, ValFormat)
                            End If

                        End If
                    Case PROP_CLASS.SMAPINT
                        ' A StrVal of three or more characters is taken as stored interval text;
                        ' otherwise the text is built from both numeric slots converted into the
                        ' current unit.
                        If Len(StrVal) >= 3 Then
                            Return StrVal
                        Else
                            Return New Interval(UnitMan.ValueToUnit(NumVal(0), UnitClass, Unit), _
                                                UnitMan.ValueToUnit(NumVal(1), UnitClass, Unit)).ToString
                        End If
                    Case Else
                        Throw New NotSupportedException("pc=" & PropClass.ToString)
                End Select

            End Get
            Set(ByVal Value As String)
                Select Case PropClass
                    Case PROP_CLASS.SMAP, PROP_CLASS.SMAPVAR
                        ' With a unit already set, the text is parsed against that unit instead.
                        If UnitClass = UNIT_CLASS.EMPTY Or Unit = Streams.UNIT.EMPTY_UNIT Then
                            objValue = UnitMan.ValueFromString(Value, UnitClass, Unit, ValFormat)
                        Else
                            objValue = UnitMan.ValueFromStringAndUnit(Value, UnitClass, Unit, ValFormat)
                        End If
                        ' In COMMON format the raw text is also kept, because the getter returns
                        ' StrVal for that format.
                        If ValFormat = VAL_FORMAT.COMMON Then
                            StrVal = Value
                        End If
                    Case PROP_CLASS.SMAPINT
                        Dim nV As New SmapInterval(Value)

                        ' A NaN bound means the text did not parse; the throw comes before any
                        ' field is changed, so the old interval stays.
                        If Double.IsNaN(nV.LBound) Or Double.IsNaN(nV.UBound) Then
                            Throw New InvalidCastException("cannot parse interval='" & Value & "'")
                        End If

                        NumVal(0) = nV.LBound
                        NumVal(1) = nV.UBound
                        ' The normalized interval text is stored so the getter can return it
                        ' directly.
                        StrVal = nV.ToString
                    Case Else
                        Throw New NotSupportedException("pc=" & PropClass.ToString)
                End Select

            End Set
        End Property


        ''' <summary>
        ''' iVal 0 is the single value or lower bound and 1 is the upper bound; the result is
        ''' expressed in the current unit.
        ''' </summary>
        ReadOnly Property NumericValue(Optional ByVal iVal As Integer = 0) As Double
            Get
                Return UnitMan.ValueToUnit(NumVal(iVal), UnitClass, Unit)
            End Get

        End Property

        Public ReadOnly Property DisplayValueWithUnit() As String
            Get
                ' The unit is appended only when there is unit text and the format is not COMMON,
                ' e.g. value "5" with unit "kg" gives "5 kg".
                If DisplayUnit.Length > 0 And ValFormat <> VAL_FORMAT.COMMON Then
                    Return DisplayValue & " " & DisplayUnit
                Else
                    Return DisplayValue
                End If
            End Get
        End Property

#Region "VariantVal Access"


        Protected Property STR() As String
            Get
                Return StrVal
            End Get
            Set(ByVal Value As String)
                StrVal = Value
            End Set
        End Property

        Protected Property DBL() As Double
            Get
                Return NumVal
            End Get
            Set(ByVal Value As Double)
                NumVal = Value
            End Set
        End Property
        Protected Property BOOL() As Boolean
            Get
                ' Any nonzero number reads as True; the setter writes only 0 or 1.
                If NumVal = 0 Then
                    Return False
                Else
                    Return True
                End If

            End Get
            Set(ByVal Value As Boolean)
                If Value = False Then
                    NumVal = 0
                Else
                    NumVal = 1
                End If
            End Set
        End Property

        ''' <summary>
        ''' Dates are kept in NumVal as OLE Automation date numbers.
        ''' </summary>
        Protected Property DAT() As Date
            Get
                Return Date.FromOADate(NumVal)
            End Get
            Set(ByVal Value As Date)
                NumVal = Value.ToOADate
            End Set
        End Property

        Protected Property objValue As Object
            Get
                ' An unknown variable type reads as Nothing.
                Select Case VarType
                    Case VAR_TYPE.DBL
                        Return DBL
                    Case VAR_TYPE.STR
                        Return STR
                    Case VAR_TYPE.BOOL
                        Return BOOL
                    Case VAR_TYPE.DAT
                        Return DAT
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(ByVal Value As Object)
                Try
                    Select Case VarType
                        Case VAR_TYPE.DBL
                            DBL = Value
                        Case VAR_TYPE.STR
                            STR = Value
                        Case VAR_TYPE.BOOL
                            BOOL = Value
                        Case VAR_TYPE.DAT
                            DAT = Value
                        ' An unknown variable type on write clears both the text and the number.
                        Case Else
                            StrVal = ""
                            NumVal = 0
                    End Select
                Catch ex As InvalidCastException
                    ' The cast error is raised again with the value and the expected type, so the
                    ' failing input can be seen.
                    Throw New InvalidCastException("val='" & Value.ToString & "' type=" & VarType.ToString)
                End Try
            End Set
        End Property
#End Region
        ''' <summary>
        ''' Resets the value and its format only; property class and unit fields stay unchanged.
        ''' </summary>
        Public Sub Clear()
            NumVal = 0
            StrVal = ""
            ValFormat = VAL_FORMAT.COMMON

        End Sub
    End Class

    Public Class SMAPPropMan
        Inherits PropMan

        Default Public Overloads Property SMAP(ByVal prop As SMAPPropDef) As SMAPValueDef
            Get
                Dim newValue As SMAPValueDef

                ' The stored value is looked up by property ID, and then the definition's unit
                ' settings are copied into it, so display uses the definition's unit.
                newValue = MyBase.vd(prop.ID)

                newValue.UnitClass = prop.UnitClass
                newValue.Unit = prop.Unit
                newValue.CustomUnit = prop.CustomUnit

                Return newValue
            End Get
            Set(ByVal Value As SMAPValueDef)
                Dim newValue As I_Value

                ' Only the numbers, the text and the format are written back; the unit fields of
                ' the assigned value are not.
                newValue = MyBase.vd(prop.ID)
                newValue.NumVal = Value.NumVal
                newValue.NumVal(1) = Value.NumVal(1)
                newValue.StrVal = Value.StrVal
                newValue.ValFormat = Value.ValFormat
            End Set
        End Property

        Public Overrides Function IsClassSupported(ByVal pc As PROP_CLASS) As Boolean
            Select Case pc
                ' These four SMAP classes are accepted; every other class, EMPTY included, is
                ' rejected.
                Case PROP_CLASS.SMAP, PROP_CLASS.SMAPVAR, _
                    PROP_CLASS.SMAPINT, PROP_CLASS.SMAPVECT
                    Return True
                Case Else
                    Return False
            End Select

        End Function
    End Class
End Namespace
