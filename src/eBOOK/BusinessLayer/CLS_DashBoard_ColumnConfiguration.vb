Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBook.BusinessLayer
  ''' <summary>
  ''' Business-side view of one dashboard column setting, converted to and from the data-layer type
  ''' CLS_CONF_NIVEL. The constructors load it, Convert2DataObject writes it back, and FindBy uses
  ''' an instance as a search filter.
  ''' </summary>
  Public Class CLS_DashBoard_ColumnConfiguration

    ''' <summary>
    ''' Each value maps one-to-one to a type code stored in Tipo. That mapping is repeated in
    ''' convert2BusinessObject, Convert2DataObject and FindBy, so adding a value means updating all
    ''' three Select blocks.
    ''' </summary>
    Public Enum eConfigurationType
      Level
      Department
      Data
      Formula
    End Enum

    ''' <summary>
    ''' Leaves every field at its declared default. FindBy relies on such an instance as the
    ''' reference for which fields count as "not set".
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Builds a CLS_CONF_NIVEL from Id and copies its fields in. Any failure during the copy comes
    ''' back as the exception rethrown by convert2BusinessObject.
    ''' </summary>
    Public Sub New(ByVal Id As Integer)
      Dim aux As CLS_CONF_NIVEL = New CLS_CONF_NIVEL(Id)
      Me.convert2BusinessObject(aux)
    End Sub

    ''' <summary>
    ''' A Nothing argument leaves every field at its default rather than failing.
    ''' </summary>
    Public Sub New(ByVal ColumnConfig As CLS_CONF_NIVEL)
      Me.convert2BusinessObject(ColumnConfig)
    End Sub
    Private _Id As Integer
    Public Property Id() As Integer
      Get
        Return Me._Id
      End Get
      Set(ByVal value As Integer)
        Me._Id = value
      End Set
    End Property

    ''' <summary>
    ''' The empty default matters to FindBy: a name that is empty after trimming is treated as no
    ''' filter.
    ''' </summary>
    Private _ColumnName As String = String.Empty
    Public Property ColumnName() As String
      Get
        Return Me._ColumnName
      End Get
      Set(ByVal value As String)
        Me._ColumnName = value
      End Set
    End Property

    Private _DescriptionColumn As String = String.Empty
    Public Property DescriptionColumn() As String
      Get
        Return Me._DescriptionColumn
      End Get
      Set(ByVal value As String)
        Me._DescriptionColumn = value
      End Set
    End Property

    ''' <summary>
    ''' -1 lies outside the enum's range (0 to 3) and marks "type not set". FindBy skips the type
    ''' filter for it, convert2BusinessObject keeps it when Tipo matches none of the four codes, and
    ''' Convert2DataObject then leaves Tipo unassigned.
    ''' </summary>
    Private _ColumnType As eConfigurationType = CType(-1, eConfigurationType)
    Public Property ColumnType() As eConfigurationType
      Get
        Return Me._ColumnType
      End Get
      Set(ByVal value As eConfigurationType)
        Me._ColumnType = value
      End Set
    End Property

    Private _Order As Integer
    Public Property [Order]() As Integer
      Get
        Return Me._Order
      End Get
      Set(ByVal value As Integer)
        Me._Order = value
      End Set
    End Property

    Private _DashBoardId As Integer
    Public Property DashBoardId() As Integer
      Get
        Return Me._DashBoardId
      End Get
      Set(ByVal value As Integer)
        Me._DashBoardId = value
      End Set
    End Property

    ''' <summary>
    ''' FindBy compares Status exactly, with no trimming or case folding, unlike the name fields.
    ''' </summary>
    Private _Status As String = String.Empty
    Public Property Status() As String
      Get
        Return Me._Status
      End Get
      Set(ByVal value As String)
        Me._Status = value
      End Set
    End Property

    ''' <summary>
    ''' Hide and ShowPercentage are never added to the FindBy filter, so a search cannot narrow on
    ''' them.
    ''' </summary>
    Private _Hide As Boolean
    Public Property Hide() As Boolean
      Get
        Return Me._Hide
      End Get
      Set(ByVal value As Boolean)
        Me._Hide = value
      End Set
    End Property
    Private _ShowPercentage As Boolean
    Public Property ShowPercentage() As Boolean
      Get
        Return Me._ShowPercentage
      End Get
      Set(ByVal value As Boolean)
        Me._ShowPercentage = value
      End Set
    End Property

    ''' <summary>
    ''' Copies every field from the data object. Columna and Col_Descri are trimmed, while Status is
    ''' copied as is. Any exception, such as Trim on a Nothing column, is written to the console and
    ''' rethrown as a new Exception carrying only the prefixed message, not the original as an inner
    ''' exception.
    ''' </summary>
    Private Sub convert2BusinessObject(ByVal ColumnConfig As CLS_CONF_NIVEL)
      Try
        If Not ColumnConfig Is Nothing Then
          With ColumnConfig
            Me.ColumnName = .Columna.Trim
            ' Tipo is trimmed and uppercased before matching, so stored codes that differ only in
            ' case or padding still map to the same enum value.
            Select Case .Tipo.Trim.ToUpper
              Case ea.aox(1960376623)
                Me.ColumnType = eConfigurationType.Level
              Case ea.aox(1960376627)
                Me.ColumnType = eConfigurationType.Department
              Case ea.aox(1960376647)
                Me.ColumnType = eConfigurationType.Data
              Case ea.aox(1960376652)
                Me.ColumnType = eConfigurationType.Formula
            End Select
            Me.DashBoardId = .Tablero
            Me.DescriptionColumn = .Col_Descri.Trim
            Me.Hide = .Ocultar
            Me.Id = .IdTablero
            Me.Order = .Orden
            Me.ShowPercentage = .ShowPercentage
            Me.Status = .Estatus
          End With
        End If
      Catch ex As Exception
        Dim msg As String = ea.aox(1960376670) & ex.Message
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh data object with values copied untrimmed. A round trip therefore loses
    ''' padding only on the way in through convert2BusinessObject, not on the way out.
    ''' </summary>
    Public Function Convert2DataObject() As CLS_CONF_NIVEL
      Dim p As CLS_CONF_NIVEL = Nothing
      Try
        Dim aux As CLS_CONF_NIVEL = New CLS_CONF_NIVEL
        With aux
          .Col_Descri = Me.DescriptionColumn
          .Columna = Me.ColumnName
          .Estatus = Me.Status
          .IdTablero = Me.Id
          .Ocultar = Me.Hide
          .Orden = Me.Order
          .ShowPercentage = Me.ShowPercentage
          .Tablero = Me.DashBoardId
          ' No Case Else: a ColumnType of -1 leaves .Tipo untouched.
          Select Case Me.ColumnType
            Case eConfigurationType.Data
              .Tipo = ea.aox(1960376647)
            Case eConfigurationType.Department
              .Tipo = ea.aox(1960376627)
            Case eConfigurationType.Formula
              .Tipo = ea.aox(1960376652)
            Case eConfigurationType.Level
              .Tipo = ea.aox(1960376623)
          End Select
        End With
        p = aux
      Catch ex As Exception
        Dim msg As String = ea.aox(1960376457) & ex.Message
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
      ' The Catch always rethrows, so reaching this line means p holds aux.
      Return p
    End Function

    ''' <summary>
    ''' Copies into a data-layer filter object only those fields that differ from a fresh instance,
    ''' then wraps each non-Nothing match. For example, a filter with only DashBoardId = 5 sets just
    ''' Tablero. Values equal to defaults (Id, Order or DashBoardId of 0, an empty Status) cannot be
    ''' searched for. The result is Nothing, never an empty list, when ColumnCfg is Nothing or
    ''' nothing matches.
    ''' </summary>
    Public Shared Function FindBy(ColumnCfg As CLS_DashBoard_ColumnConfiguration) As List(Of CLS_DashBoard_ColumnConfiguration)
      Dim findList As List(Of CLS_DashBoard_ColumnConfiguration) = Nothing
      Try
        If Not ColumnCfg Is Nothing Then
          Dim def As CLS_DashBoard_ColumnConfiguration = New CLS_DashBoard_ColumnConfiguration
          Dim bd As CLS_CONF_NIVEL = New CLS_CONF_NIVEL
          With ColumnCfg
            ' Compares trimmed and case-insensitively, so an all-blank name counts as unset. The
            ' trimmed text is what gets stored.
            If Not .ColumnName.Trim.ToUpper = def.ColumnName.Trim.ToUpper Then
              bd.Columna = .ColumnName.Trim
            End If
            If .ColumnType > -1 Then
              Select Case .ColumnType
                Case eConfigurationType.Level
                  bd.Tipo = ea.aox(1960376623)
                Case eConfigurationType.Department
                  bd.Tipo = ea.aox(1960376627)
                Case eConfigurationType.Data
                  bd.Tipo = ea.aox(1960376647)
                Case eConfigurationType.Formula
                  bd.Tipo = ea.aox(1960376652)
              End Select
            End If
            If Not .DashBoardId = def.DashBoardId Then
              bd.Tablero = .DashBoardId
            End If
            ' Unlike ColumnName, the description is stored untrimmed even though it is compared
            ' trimmed.
            If Not .DescriptionColumn.Trim.ToUpper = def.DescriptionColumn.Trim.ToUpper Then
              bd.Col_Descri = .DescriptionColumn
            End If
            If Not .Id = def.Id Then
              bd.IdTablero = .Id
            End If
            If Not .Order = def.Order Then
              bd.Orden = .Order
            End If
            If Not .Status = def.Status Then
              bd.Estatus = .Status
            End If
          End With
          Dim DBFindList As List(Of CLS_CONF_NIVEL) = CLS_CONF_NIVEL.FindBy(bd)
          ' An empty or Nothing result leaves findList as Nothing.
          If Not DBFindList Is Nothing AndAlso DBFindList.Count > 0 Then
            Dim aux As List(Of CLS_DashBoard_ColumnConfiguration) = New List(Of CLS_DashBoard_ColumnConfiguration)
            For Each d As CLS_CONF_NIVEL In DBFindList
              If Not d Is Nothing Then
                aux.Add(New CLS_DashBoard_ColumnConfiguration(d))
              End If
            Next
            findList = aux
          End If
        End If
      Catch ex As Exception
        Dim msg As String = ea.aox(1960376524) & ex.Message
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
      Return findList
    End Function
  End Class

End Namespace
