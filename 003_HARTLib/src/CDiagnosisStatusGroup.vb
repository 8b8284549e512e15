Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports IXRIRIO.TurboDataSet

''' <summary>
''' class that represents a single diagnosis state
''' </summary>
''' <remarks></remarks>
Friend Class CDiagnosisSingleStatus

  'bit to which this status belongs
  Private m_BitPosition As Integer

  'status text
  Private m_Text As String

  'status description
  Private m_Description As String

  'status measures to solve
  Private m_MeasureToSolve As String

  'status icon
  Private m_IconIndex As Integer

  'private translator
  Private m_Translator As CJaldetoPrivateGUITranslator

  'error category
  Private m_ErrorCategory As CGlobals.eErrorCategory

  ''' <summary>
  ''' constructor
  ''' </summary>
  ''' <param name="a_BitPosition"></param>
  ''' <param name="a_Text"></param>
  ''' <param name="a_Category"></param>
  ''' <param name="a_Description"></param>
  ''' <param name="a_MeasuresToSolve"></param>
  ''' <param name="a_env"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal a_BitPosition As Integer, _
                   ByVal a_Text As String, _
                   ByVal a_Category As String, _
                   ByVal a_Description As String, _
                   ByVal a_MeasuresToSolve As String, _
                   ByVal a_env As IAppEnvironment)

    ' Each status owns its own translator, loaded with the environment language, so it can
    ' translate independently of the group; SetLanguage must be called on every status to keep
    ' them in step.
    m_Translator = New CJaldetoPrivateGUITranslator(a_env, "DTMDataModel", False)
    m_Translator.RunTranslation(a_env.Language)
    m_BitPosition = a_BitPosition
    'Invalid status information from HART. If neccessary remove '$'
    m_Text = a_Text.Replace("$", "")
    m_Description = a_Description.Replace("$", "")
    m_MeasureToSolve = a_MeasuresToSolve.Replace("$", "")

    ' The category string must match one of these names exactly. Any other value throws, which
    ' aborts the group constructor and so the whole group. The icon index 0..6 follows this case
    ' order, so the image list needs its icons in the same order.
    Select Case a_Category
      Case "INFORMATION"
        m_IconIndex = 0
        m_ErrorCategory = CGlobals.eErrorCategory.ecInformation

      Case "WARNING"
        m_IconIndex = 1
        m_ErrorCategory = CGlobals.eErrorCategory.ecWarning

      Case "ERROR"
        m_IconIndex = 2
        m_ErrorCategory = CGlobals.eErrorCategory.ecError

      Case "MAINTENANCE_REQUIRED"
        m_IconIndex = 3
        m_ErrorCategory = CGlobals.eErrorCategory.ecMaintenanceRequireed

      Case "OUT_OF_SPEC"
        m_IconIndex = 4
        m_ErrorCategory = CGlobals.eErrorCategory.ecOutOfSpecification

      Case "FUNCTION_CHECK"
        m_IconIndex = 5
        m_ErrorCategory = CGlobals.eErrorCategory.ecFunctionCheck

      Case "DEVICE_FAILURE"
        m_IconIndex = 6
        m_ErrorCategory = CGlobals.eErrorCategory.ecDeviceFailure

      Case Else
        Throw New ArgumentException("Invalid Value for a_Category!")
    End Select

  End Sub

  ''' <summary>
  ''' sets the language
  ''' </summary>
  ''' <param name="a_Language"></param>
  ''' <remarks></remarks>
  Public Sub SetLanguage(ByVal a_Language As String)
    m_Translator.RunTranslation(a_Language)
  End Sub

  ''' <summary>
  ''' checks if the given flag is set
  ''' </summary>
  ''' <param name="a_Value"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function IsFlagActive(ByVal a_Value As Long) As Boolean
    ' Mask is the single bit at m_BitPosition, e.g. bit 3 gives 2^3 = 8. 2^ yields a Double; for
    ' bit 63 the result exceeds the Long range, so positions must stay within 0..62.
    Dim _Mask As Long = CLng(2 ^ m_BitPosition)

    ' With a one-bit mask this is true exactly when that bit is set, e.g. value 10 (1010b) And 8
    ' = 8, so bit 3 is active.
    If (a_Value And _Mask) = _Mask Then
      Return True
    End If

    Return False
  End Function

  ''' <summary>
  ''' returns the text of the status
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property DiagText() As String
    Get
      ' The stored text is the untranslated key; translating on every read lets a language
      ' change take effect without rebuilding the status.
      Return m_Translator.GetEntry(m_Text)
    End Get
  End Property

  ''' <summary>
  ''' returns the status description
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property DiagDescription() As String
    Get
      Return m_Translator.GetEntry(m_Description)
    End Get
  End Property

  ''' <summary>
  ''' returns the measures to solve for the failure
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property DiagMeasuresToSolve() As String
    Get
      Return m_Translator.GetEntry(m_MeasureToSolve)
    End Get
  End Property

  ''' <summary>
  ''' returns the icon Index of the status
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property IconIndex() As Integer
    Get
      Return m_IconIndex
    End Get
  End Property

  ''' <summary>
  ''' returns the eror category of the status
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property ErrorCategory() As CGlobals.eErrorCategory
    Get
      Return m_ErrorCategory
    End Get
  End Property
End Class

''' <summary>
''' class that represents the diagnosis status of one group (see PDM)
''' </summary>
''' <remarks></remarks>
Friend Class CDiagnosisStatusGroup

  ''' <summary>
  ''' These must match the column names of the status table in the XML data set.
  ''' </summary>
  Private Const STATUS_VALUE_COLUMN_NAME As String = "Value"
  Private Const STATUS_TEXT_COLUMN_NAME As String = "Name"
  Private Const STATUS_CATEGORY_COLUMN_NAME As String = "Category"
  Private Const STATUS_DESCRIPTION_COLUMN_NAME As String = "Description"
  Private Const STATUS_MEASURES_TO_SOLVE_COLUMN_NAME As String = "MeasuresToSolve"

  'status collection for this group
  Private m_StatusCollection As CDiagnosisSingleStatus()

  'name of this group
  Private m_StatusGroupName As String

  'private translator
  Private m_Translator As CJaldetoPrivateGUITranslator

  ''' <summary>
  ''' constructor
  ''' </summary>
  ''' <param name="a_DataSetFilename"></param>
  ''' <param name="a_StatusGroupTableName"></param>
  ''' <param name="a_StatusGroupName"></param>
  ''' <param name="a_env"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal a_DataSetFilename As String, _
                 ByVal a_StatusGroupTableName As String, _
                 ByVal a_StatusGroupName As String, _
                 ByVal a_env As IAppEnvironment)

    Dim _DataSet As CTurboDataSet
    Dim _StatusGroupTable As CTurboDataTable
    Dim _Counter As Integer

    ' Starts as an empty array, so a table without rows yields a group with no children and
    ' category ecNoError instead of a Nothing collection.
    ReDim m_StatusCollection(-1)
    _DataSet = New CTurboDataSet()

    m_Translator = New CJaldetoPrivateGUITranslator(a_env, "DTMDataModel", False)
    m_Translator.RunTranslation(a_env.Language)

    m_StatusGroupName = a_StatusGroupName

    _DataSet.readXml(a_DataSetFilename)

    _StatusGroupTable = _DataSet.getTable(a_StatusGroupTableName)

    ' The array grows by one per row, so status order follows table row order, which is also the
    ' order of the child nodes.
    For _Counter = 0 To _StatusGroupTable.getRowCount() - 1
      'Add a element to the status collection
      ReDim Preserve m_StatusCollection(m_StatusCollection.Length)

      'Add new element
      '                                        Bit value from PDM                                 Text from PDM                     Category from PDM                                   Description from PDM                                      Measures to solve from PDM
      m_StatusCollection(m_StatusCollection.Length - 1) = New CDiagnosisSingleStatus(CType(_StatusGroupTable.getItem(STATUS_VALUE_COLUMN_NAME, _Counter), Integer), _StatusGroupTable.getItem(STATUS_TEXT_COLUMN_NAME, _Counter), _StatusGroupTable.getItem(STATUS_CATEGORY_COLUMN_NAME, _Counter), _StatusGroupTable.getItem(STATUS_DESCRIPTION_COLUMN_NAME, _Counter), _StatusGroupTable.getItem(STATUS_MEASURES_TO_SOLVE_COLUMN_NAME, _Counter), a_env)
    Next _Counter

  End Sub

  ''' <summary>
  ''' creates a tree node with childen 
  ''' Sets the icon index of the node to the highest value of its children
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetDiagnosisTreeNode(ByVal a_DiagnosisValue As Long) As TreeNode

    Dim _ParentNode As TreeNode
    Dim _GroupNode As TreeNode
    Dim _SingleStatus As CDiagnosisSingleStatus
    Dim _LowestNodeIconIndex As Integer
    Dim _HighestErrorCategoryForNode As CGlobals.eErrorCategory

    ' The group name is translated on each call, so a rebuilt tree shows the current language.
    _ParentNode = New TreeNode(m_Translator.GetEntry(m_StatusGroupName))

    'Find highes icon index and highest category for x / 3 given status
    _LowestNodeIconIndex = -1
    _HighestErrorCategoryForNode = CGlobals.eErrorCategory.ecNoError
    ' With no active flag the parent keeps icon index -1, category ecNoError and no children.
    For Each _SingleStatus In m_StatusCollection
      If _SingleStatus.IsFlagActive(a_DiagnosisValue) Then
        'Add node to three
        _GroupNode = _ParentNode.Nodes.Add(_SingleStatus.DiagText)
        'Set image for node
        _GroupNode.SelectedImageIndex = _SingleStatus.IconIndex
        _GroupNode.StateImageIndex = _SingleStatus.IconIndex
        _GroupNode.ImageIndex = _SingleStatus.IconIndex
        'Attach the right clicked status for later usage
        _GroupNode.Tag = _SingleStatus

        ' Despite the variable name this keeps the highest icon index. It is tracked apart from
        ' the category because icon order is fixed in CDiagnosisSingleStatus, while category
        ' order comes from the enum values.
        If _SingleStatus.IconIndex > _LowestNodeIconIndex Then
          _LowestNodeIconIndex = _SingleStatus.IconIndex
        End If

        ' Compares the numeric enum values, so the enum's order decides which category counts as
        ' highest.
        If _SingleStatus.ErrorCategory > _HighestErrorCategoryForNode Then
          _HighestErrorCategoryForNode = _SingleStatus.ErrorCategory
        End If
      End If
    Next

    _ParentNode.SelectedImageIndex = _LowestNodeIconIndex
    _ParentNode.StateImageIndex = _LowestNodeIconIndex
    _ParentNode.ImageIndex = _LowestNodeIconIndex
    ' The parent Tag holds an eErrorCategory while child Tags hold a CDiagnosisSingleStatus;
    ' code reading Tag must tell them apart by level.
    _ParentNode.Tag = _HighestErrorCategoryForNode

    Return _ParentNode
  End Function

  ''' <summary>
  ''' returns the current error category
  ''' </summary>
  ''' <param name="a_DiagnosisValue">current diagnosis value</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetCurrentErrorCategory(ByVal a_DiagnosisValue As Long) As CGlobals.eErrorCategory
    Dim _SingleStatus As CDiagnosisSingleStatus
    Dim _HighestErrorCategoryForNode As CGlobals.eErrorCategory

    _HighestErrorCategoryForNode = CGlobals.eErrorCategory.ecNoError
    ' Same selection as GetDiagnosisTreeNode without building nodes; both must use the same rule
    ' so the tree and this result agree.
    For Each _SingleStatus In m_StatusCollection
      If _SingleStatus.IsFlagActive(a_DiagnosisValue) Then
        If _SingleStatus.ErrorCategory > _HighestErrorCategoryForNode Then
          _HighestErrorCategoryForNode = _SingleStatus.ErrorCategory
        End If
      End If
    Next

    Return _HighestErrorCategoryForNode
  End Function

  ''' <summary>
  ''' Sets the language
  ''' </summary>
  ''' <param name="a_Language"></param>
  ''' <remarks></remarks>
  Public Sub SetLanguage(ByVal a_Language As String)

    Dim _SingleStatus As CDiagnosisSingleStatus

    ' Each status has its own translator, so the language must be passed down as well.
    m_Translator.RunTranslation(a_Language)
    For Each _SingleStatus In m_StatusCollection
      _SingleStatus.SetLanguage(a_Language)
    Next
  End Sub
End Class
