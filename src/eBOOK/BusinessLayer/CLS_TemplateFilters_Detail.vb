' Holds one filter condition of a template as an editable business-layer object and converts it to
' and from the data-layer class of the same name. The constructor that takes a data-layer row
' calls LoadFrom to copy its fourteen values into the properties. The shared ToDataLayer copies
' the same fourteen values back out for a whole array, skipping null entries. The
' System.ComponentModel attributes on most properties control how they appear when the object is
' shown in a property grid. Both copy routines catch any failure, write a message to the console
' and throw a new System.Exception carrying that message.
Imports System.ComponentModel

Namespace eBook.BusinessLayer
    Public Class CLS_TemplateFilters_Detail
#Region "Fields"
        ''' <summary>
        ''' DebuggerBrowsable Never hides these backing fields from debugger windows, so the
        ''' debugger shows only the properties. The string fields start as String.Empty, so a new
        ''' object never returns Nothing for them unless a caller assigns Nothing.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _id As Int32
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _variableName As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _concatena As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _fieldName As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _fieldDescription As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _fieldBookType As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _sectionType As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _operator As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _defValue As String = String.Empty
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _ask As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _obligatorio As Boolean = False
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _soloLectura As Boolean = False
        ''' <summary>
        ''' This field has no initializer, so a new object holds the enum's zero value until
        ''' LoadFrom or the setter assigns one.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _environmentVariable As Common.EntityObjects.CLS_EnvironmentVariables.eVariable
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _fieldHelpId As Int32
#End Region
#Region "Constructor(s)"
        ''' <summary>
        ''' This constructor leaves every field at its declared default: empty strings, False flags
        ''' and zero for the numbers and the enum.
        ''' </summary>
        Public Sub New()
            'Constructor vacio
        End Sub
        ''' <summary>
        ''' Passing Nothing gives the same result as the empty constructor, because LoadFrom skips a
        ''' null argument.
        ''' </summary>
        Public Sub New(ByVal Filter As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_TemplateFilters_Detail)
            LoadFrom(Filter)
        End Sub
#End Region
#Region "Properties"
        ''' <summary>
        ''' SoloLectura, Obligatorio and Id carry no ComponentModel attributes, so a property grid
        ''' shows them with its default settings, not the Data category and read-only flag that the
        ''' other properties declare.
        ''' </summary>
        Public Property SoloLectura As Boolean
            Get
                Return _soloLectura
            End Get
            Set(ByVal value As Boolean)
                _soloLectura = value
            End Set
        End Property
        Public Property Obligatorio As Boolean
            Get
                Return _obligatorio
            End Get
            Set(value As Boolean)
                _obligatorio = value
            End Set
        End Property
        Public Property Id As Integer
            Get
                Return _id
            End Get
            Set(value As Integer)
                _id = value
            End Set
        End Property
        ''' <summary>
        ''' ReadOnly(True) only makes a property grid show the value as not editable. The setter
        ''' still works from code, and LoadFrom relies on that to fill the object.
        ''' </summary>
        <Bindable(True)>
        <[ReadOnly](True)>
        <Category("Data")>
        <DisplayName("NombreVariable")>
        <Description("Nombre de la variable que se utilizará para identificar este filtro.")>
        <Browsable(True)>
        <DesignOnly(False)>
        Public Property VariableName As String
            Get
                Return _variableName
            End Get
            Set(value As String)
                _variableName = value
            End Set
        End Property
        ''' <summary>
        ''' The value is stored as free text, and nothing in this class checks that it is actually
        ''' and/or.
        ''' </summary>
        <Bindable(True)>
        <[ReadOnly](True)>
        <DesignOnly(False)>
        <Category("Data")>
        <DisplayName("Concatenador")>
        <Description("Operador booleano tipo and/or que se utilizará para concatenar este filtro con los demás.")>
        <Browsable(True)>
        Public Property Concatena As String
            Get
                Return _concatena
            End Get
            Set(value As String)
                _concatena = value
            End Set
        End Property
        <Bindable(True)>
        <[ReadOnly](True)>
        <DesignOnly(False)>
        <Category("Data")>
        <DisplayName("NombreCampo")>
        <Description("Nombre del campo de la base de datos que se utilizará para filtrar la información.")>
        <Browsable(True)>
        Public Property FieldName As String
            Get
                Return _fieldName
            End Get
            Set(value As String)
                _fieldName = value
            End Set
        End Property
        <Bindable(True)>
        <[ReadOnly](True)>
        <DesignOnly(False)>
        <Category("Data")>
        <DisplayName("Descripcion")>
        <Description("Obtiene o establece la descripción del filtro")>
        <Browsable(True)>
        Public Property FieldDescription As String
            Get
                Return _fieldDescription
            End Get
            Set(value As String)
                _fieldDescription = value
            End Set
        End Property
        <Bindable(True)>
        <[ReadOnly](True)>
        <DesignOnly(False)>
        <Category("Data")>
        <DisplayName("Tipo")>
        <Description("Tipo de campo de minetra que corresponde al campo con el cual se hace el filtrado de la información.")>
        <Browsable(True)>
        Public Property FieldBookType As String
            Get
                Return _fieldBookType
            End Get
            Set(value As String)
                _fieldBookType = value
            End Set
        End Property
        <Bindable(True)>
        <[ReadOnly](True)>
        <DesignOnly(False)>
        <Category("Data")>
        <DisplayName("Seccion")>
        <Description("Sección a la cual pertenece el campo con el cual se realiza el filtrado de la información.")>
        <Browsable(True)>
        Public Property SectionType As String
            Get
                Return _sectionType
            End Get
            Set(value As String)
                _sectionType = value
            End Set
        End Property
        ''' <summary>
        ''' The brackets are needed because Operator is a Visual Basic keyword. LoadFrom and
        ''' ToDataLayer write Me.Operator and .Operator, where member access allows the plain name.
        ''' </summary>
        <Bindable(True)>
        <[ReadOnly](True)>
        <DesignOnly(False)>
        <Category("Data")>
        <DisplayName("Operador")>
        <Description("Operador que se utiliza para comparar el campo con su valor.")>
        <Browsable(True)>
        Public Property [Operator] As String
            Get
                Return _operator
            End Get
            Set(value As String)
                _operator = value
            End Set
        End Property
        ''' <summary>
        ''' The default value is kept as a string whatever FieldBookType says, and no conversion or
        ''' validation against that type happens here.
        ''' </summary>
        <Bindable(True)>
        <[ReadOnly](True)>
        <DesignOnly(False)>
        <Category("Data")>
        <DisplayName("ValorDefault")>
        <Description("Valor default con el caul se comparará.")>
        <Browsable(True)>
        Public Property DefValue As String
            Get
                Return _defValue
            End Get
            Set(value As String)
                _defValue = value
            End Set
        End Property
        <Bindable(True)>
        <[ReadOnly](True)>
        <DesignOnly(False)>
        <Category("Data")>
        <DisplayName("Preguntar")>
        <Description("Valor booleano que indica si el valor con el cual se comparará debe preguntarse al usuario.")>
        <Browsable(True)>
        Public Property Ask As Boolean
            Get
                Return _ask
            End Get
            Set(value As Boolean)
                _ask = value
            End Set
        End Property
        ''' <summary>
        ''' This enum value is copied as is in both directions, with no range check on the way in or
        ''' out.
        ''' </summary>
        <DesignOnly(False)>
        <Bindable(True)>
        <[ReadOnly](True)>
        <Category("Data")>
        <DisplayName("VariableEntorno")>
        <Description("Obtiene o establece la variable de entorno que se utilizará como el valor para comparar el filtro.")>
        <Browsable(True)>
        Public Property EnvironmentVariable() As Common.EntityObjects.CLS_EnvironmentVariables.eVariable
            Get
                Return _environmentVariable
            End Get
            Set(value As Common.EntityObjects.CLS_EnvironmentVariables.eVariable)
                _environmentVariable = value
            End Set
        End Property
        <DesignOnly(False)>
        <Bindable(True)>
        <[ReadOnly](True)>
        <Category("Data")>
        <DisplayName("Id Ayuda")>
        <Description("Obtiene o establece el id de la ayuda que se utilizará en este filtro.")>
        <Browsable(True)>
        Public Property FieldHelpId() As Integer
            Get
                Return _fieldHelpId
            End Get
            Set(value As Integer)
                _fieldHelpId = value
            End Set
        End Property
#End Region
#Region "Private methods"
        ''' <summary>
        ''' Copies each of the fourteen values from the data-layer row through this object's
        ''' setters. ToDataLayer copies the same list the other way, so a property added to one
        ''' routine must also be added to the other or its value is lost on a round trip.
        ''' </summary>
        Private Sub LoadFrom(ByVal filter As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_TemplateFilters_Detail)
            Try
                ' A null row leaves all defaults in place instead of raising an error.
                If Not filter Is Nothing Then
                    With filter
                        Me.Ask = .Ask
                        Me.Concatena = .Concatena
                        Me.DefValue = .DefValue
                        Me.FieldBookType = .FieldBookType
                        Me.FieldDescription = .FieldDescription
                        Me.FieldName = .FieldName
                        Me.Id = .Id
                        Me.Operator = .Operator
                        Me.SectionType = .SectionType
                        Me.VariableName = .VariableName
                        Me.EnvironmentVariable = .EnvironmentVariable
                        Me.Obligatorio = .Obligatorio
                        Me.SoloLectura = .SoloLectura
                        Me.FieldHelpId = .FieldHelpId
                    End With
                End If
            Catch ex As Exception
                ' Any exception is replaced by a new System.Exception whose text includes the
                ' original message. Callers therefore catch System.Exception rather than the
                ' original type. The same text is also written to the console first.
                Dim msg As String = String.Format([ea].aox(1960394706), ex.Message)
                Console.WriteLine(msg)
                Throw New System.Exception(msg)
            End Try
        End Sub
#End Region
#Region "internal methods"
        ''' <summary>
        ''' Builds a new data-layer array from business objects. It returns Nothing when filters is
        ''' Nothing. It returns an empty array when filters is empty or holds only Nothing.
        ''' Otherwise it returns one new row per non-null item, in input order.
        ''' </summary>
        Friend Shared Function ToDataLayer(ByVal filters() As CLS_TemplateFilters_Detail) As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_TemplateFilters_Detail()
            Dim rows As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_TemplateFilters_Detail() = Nothing
            Try
                If Not filters Is Nothing Then
                    'Creamos un arreglo temporal para almacenar las filas
                    rows = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_TemplateFilters_Detail() {}
                    ' Null items are skipped, so output positions need not match input positions.
                    ' For input {a, Nothing, b}, a lands at index 0 and b at index 1, and the
                    ' result has length 2.
                    For Each item As CLS_TemplateFilters_Detail In filters
                        If Not item Is Nothing Then
                            ' ReDim takes an upper bound, so using the current length as the bound
                            ' grows the array by exactly one, and Preserve keeps the earlier rows.
                            ' For example, length 0 becomes bounds 0..0, and length 1 becomes
                            ' 0..1. Each growth copies the array, so n items cost on the order of
                            ' n squared element copies.
                            ReDim Preserve rows(rows.Length)
                            ' A fresh data-layer row is created for each item, so the result
                            ' shares no row objects with the input or with any earlier call.
                            rows(rows.Length - 1) = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_TemplateFilters_Detail()
                            With rows(rows.Length - 1)
                                .Ask = item.Ask
                                .Concatena = item.Concatena
                                .DefValue = item.DefValue
                                .FieldBookType = item.FieldBookType
                                .FieldDescription = item.FieldDescription
                                .FieldName = item.FieldName
                                .Id = item.Id
                                .Operator = item.Operator
                                .SectionType = item.SectionType
                                .VariableName = item.VariableName
                                .EnvironmentVariable = item.EnvironmentVariable
                                .Obligatorio = item.Obligatorio
                                .SoloLectura = item.SoloLectura
                                .FieldHelpId = item.FieldHelpId
                            End With
                        End If
                    Next
                End If
                ' This returns Nothing when filters was Nothing, because rows keeps its initial
                ' value in that case.
                Return rows
            Catch ex As Exception
                ' Failures follow the same pattern as in LoadFrom: the console gets the message,
                ' and the caller gets a new System.Exception with that text.
                Dim msg As String = String.Format([ea].aox(1960394498), ex.Message)
                Console.WriteLine(msg)
                Throw New System.Exception(msg)
            End Try
        End Function
#End Region
    End Class
End Namespace
