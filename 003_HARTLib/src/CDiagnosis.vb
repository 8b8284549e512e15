' A Windows Forms dialog that reads diagnosis status values from a device and shows the active
' ones in a tree, grouped by error category, with details for the selected entry. The function
' arguments drive everything. Argument 0 is a flag the form sets while it is open and clears in
' Close. The arguments after it come in pairs, and each pair builds one CDiagnosisStatusGroup.
' ReadDiagnostics sends the first argument of every pair to ReadFromDevice and disables the read
' button. The base class then raises CommTransactionsFinished, whose handler rebuilds the tree
' through BuildTree, or CommTransactionsFinishedWithError, whose handler clears it. Selecting a
' node fills the detail area through tvw_ActiveDiagnosisValues_AfterSelect.
Partial Friend Class CDiagnosis
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region "Constants"

    '**************************************************************************************************
    'Enums
    '**************************************************************************************************
    Private Enum DisplayedValues As Integer
        ''' <summary>
        ''' The three detail-panel layouts applied by SetControlVisibility: nothing shown, a
        ''' category header only, or a full single-status description.
        ''' </summary>
        none = 0
        StatusGroup = 1
        SingleStatus = 2
    End Enum
    '**************************************************************************************************
    'Constants
    '**************************************************************************************************
    Private Const PARAM_SUPRESS_FRAME_MESSAGES As Integer = 0
    ''' <summary>
    ''' Index of the first argument of the first status-group pair, which comes right after the
    ''' suppress flag at index 0.
    ''' </summary>
    Private Const PARAMETER_OFFSET As Integer = 1
    ''' <summary>
    ''' Each status group uses two consecutive function arguments. The first holds the status value
    ''' read from the device and the second is passed to the CDiagnosisStatusGroup constructor.
    ''' </summary>
    Private Const NUM_OF_PARAMETER_GRP_ITEMS As Integer = 2

    '----------------------------------------------------------------------------------------------------------------------------------------
    'Names for translator
    '----------------------------------------------------------------------------------------------------------------------------------------
    Private Const NAME_READ_DIAGNOSIS_VALUES As String = "HARTLib.LBL_ReadDiagnosisValues"
    Private Const NAME_CURRENT_STATUS_DISPLAY As String = "HARTLib.LBL_CurrentStatusDisplay"
    Private Const NAME_STATUS_UPDATED As String = "HARTLib.LBL_StatusUpdated"
    Private Const NAME_ERROR_CATEGORY As String = "HARTLib.LBL_ErrorCategory"
    Private Const NAME_DETAILED_STATUS_INFORMATION As String = "HARTLib.LBL_DetailedStatusInformation"
    Private Const NAME_STATUS_DESCRIPTION As String = "HARTLib.LBL_StatusDescription"
    Private Const NAME_MEASURES_TO_SOLVE As String = "HARTLib.LBL_MeasuresToSolve"
    Private Const NAME_BUTTON_READ_FROM_DEVICE As String = "HARTLib.BTN_ReadFromDevice"
    Private Const NAME_ERROR_READING_DIAGNOSIS As String = "HARTLib.LBL_ErrorReadingDiagnosis"

    Private Const NAME_INFORMATION As String = "HARTLib.Information"
    Private Const NAME_WARNING As String = "HARTLib.Warning"
    Private Const NAME_ERROR As String = "HARTLib.Error"
    Private Const NAME_MAINTENANCE_REQUIRED As String = "HARTLib.MaintenanceRequired"
    Private Const NAME_OUT_OF_SPEC As String = "HARTLib.OutOfSpecification"
    Private Const NAME_FUNCTION_CHECK As String = "HARTLib.FunctionCheck"
    Private Const NAME_DEVICE_FAILURE As String = "HARTLib.DeviceFailure"

#End Region
#Region "Globals"
    ''' <summary>
    ''' Starts as an empty array, not Nothing, so the loops in SetLanguage and BuildTree run zero
    ''' times when SetLanguage is called from MyInitialize before any group is created.
    ''' </summary>
    Private m_StatusGroups() As CDiagnosisStatusGroup = New CDiagnosisStatusGroup() {}
    ''' <summary>
    ''' Translated headings cached by SetLanguage and written in bold into the rich text box when a
    ''' single status is selected.
    ''' </summary>
    Private m_StatusDescriptionText, m_MeasuresToSolveText As String
    ''' <summary>
    ''' Created once: the rich text box keeps the fonts it is given and draws with them later.
    ''' </summary>
    Private Shared ReadOnly m_NormalFont As New Font("Arial", 9), m_BoldFont As New Font("Arial", 9, FontStyle.Bold)


#End Region ' Globals'
#Region "CForm Overriding Subs"

    '**************************************************************************************************
    'Name:      Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
    '                          ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
    'Purpose:   Creates an instance of the form.
    '**************************************************************************************************
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        ' The base form receives the argument array and environment that FunctionArguments and
        ' AppEnvironment return later.
        MyBase.New(a_args, a_env)

        ' Sets argument 0 to 1 while the form is open, which requires the caller to pass at least
        ' one argument. Close sets it back to 0.
        Me.ShowErrorDlg = False
        a_args(PARAM_SUPRESS_FRAME_MESSAGES).IntValue = 1

        InitializeComponent()
        ' Runs after InitializeComponent because it sets properties on designer controls and fills
        ' TvwImageList.
        MyInitialize()

    End Sub
    '**************************************************************************************************
    'Name       Private Sub MyInitialize()
    '**************************************************************************************************
    Private Sub MyInitialize()

        ' The dictionary must be loaded before SetLanguage, which looks up every label text
        ' through the translator.
        Me.Translator.AddDictionaryFile("HARTLibDictionary")
        SetLanguage(Me.AppEnvironment.Language)

        ' Asks the base class not to disable controls while data is pushed to the external
        ' control. The form's Enabled state is handled separately in
        ' CDiagnosis_UpdateDataToExternalControlFinished.
        UpdateDataToExternalControlRestrictions = JALDETO.GUI.CJaldetoAuxPrivateGUI.eUpdateDataToExternalControlRestrictions.eUpdateDataDontDisableCtrl

        ' BuildTree uses eIconIndex values as positions in this image list. The images are added
        ' here in the order information, warning, error, maintenance required, out of
        ' specification, function check, failure.
        TvwImageList.Images.Add(My.Resources.NE107_Information1)
        TvwImageList.Images.Add(My.Resources.Warning1)
        TvwImageList.Images.Add(My.Resources._Error1)
        TvwImageList.Images.Add(My.Resources.NE107_MaintenanceRequired1)
        TvwImageList.Images.Add(My.Resources.NE107_OutOfSpec1)
        TvwImageList.Images.Add(My.Resources.NE107_FunctionCheck1)
        TvwImageList.Images.Add(My.Resources.NE107_Failure1)


        rtb_DiagText.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_APP_AREA

        ' Without a communication object the whole form is disabled. The same check runs again
        ' after each external data update.
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If


        ' The detail area stays hidden until a tree node is selected.
        SetControlVisibility(DisplayedValues.none)

        Dim nCount As Integer
        ' Builds one status group per argument pair after argument 0. For example, 5 arguments
        ' give (5 - 1) / 2 = 2, so the loop runs for nCount 0 and 1. The first group uses
        ' arguments 1 and 2, and the second uses arguments 3 and 4.
        For nCount = 0 To CInt((Me.FunctionArguments.Length - 1) / NUM_OF_PARAMETER_GRP_ITEMS) - 1
            ' Grows the array by one element per pass and keeps the groups already created.
            ReDim Preserve m_StatusGroups(m_StatusGroups.Length)
            m_StatusGroups(m_StatusGroups.Length - 1) = _
                    New CDiagnosisStatusGroup(Me.AppEnvironment.AppPath & "XMLData\DTMDataModel.xml", _
                                              Me.FunctionArguments(nCount * NUM_OF_PARAMETER_GRP_ITEMS + PARAMETER_OFFSET + 1).Value, _
                                              Me.FunctionArguments(nCount * NUM_OF_PARAMETER_GRP_ITEMS + PARAMETER_OFFSET).Name, _
                                              Me.AppEnvironment)
        Next

        ' Starts a device read immediately, so the tree fills as soon as the transactions finish.
        ReadDiagnostics()

    End Sub
    ''' <summary>
    ''' Gathers the status-value argument of each group, at indexes 1, 3, 5 and so on, and passes
    ''' them to ReadFromDevice. The button stays disabled until one of the two CommTransactions
    ''' handlers re-enables it.
    ''' </summary>
    Public Sub ReadDiagnostics()
        ' An upper bound of -1 declares an empty array, which the loop below grows one element at
        ' a time.
        Dim oArgs(-1) As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim nCount As Integer

        lbl_StatusUpdated.ForeColor = Color.Black
        ' The label shows a reading message until a completion handler replaces it with the result
        ' count or an error text.
        lbl_StatusUpdated.Text = Me.Translator.GetEntry(NAME_READ_DIAGNOSIS_VALUES)

        For nCount = 0 To m_StatusGroups.Length - 1
            ReDim Preserve oArgs(oArgs.Length)
            ' Only the first argument of each pair is read from the device. BuildTree later reads
            ' its Value again to decide which statuses are active.
            oArgs(oArgs.Length - 1) = Me.FunctionArguments(nCount * NUM_OF_PARAMETER_GRP_ITEMS + PARAMETER_OFFSET)
        Next

        btn_ReadFromDevice.Enabled = False
        ReadFromDevice(oArgs)
    End Sub
    '**************************************************************************************************
    'Name       Public Overrides Function Close() As Boolean
    'Purpose    Re-enables frame messages, raises event to update data and closes
    '**************************************************************************************************
    Public Overrides Function Close() As Boolean

        ' Clears the flag set in the constructor and raises the update-data event before the base
        ' class closes the form.
        Me.FunctionArguments(PARAM_SUPRESS_FRAME_MESSAGES).IntValue = 0
        Me.RaiseUpdateDataEvent()
        Return MyBase.Close

    End Function

#End Region
#Region "TreeView functions"
    ''' <summary>
    ''' Shows or hides the category header and detail controls in one place so the three layouts
    ''' stay consistent. Any value other than the three cases leaves visibility unchanged.
    ''' </summary>
    Private Sub SetControlVisibility(ByVal a_Value As DisplayedValues)
        Select Case a_Value
            Case DisplayedValues.none
                lbl_DetailedStatusInformation.Visible = False
                pbx_ErrorCategoryIcon.Visible = False
                pbx_Border.Visible = False
                lbl_ErrorCategory.Visible = False
                lbl_ErrorCategoryDetails.Visible = False
                rtb_DiagText.Visible = False

            Case DisplayedValues.StatusGroup
                lbl_DetailedStatusInformation.Visible = True
                pbx_ErrorCategoryIcon.Visible = True
                pbx_Border.Visible = True
                lbl_ErrorCategory.Visible = True
                lbl_ErrorCategoryDetails.Visible = False
                rtb_DiagText.Visible = False

            Case DisplayedValues.SingleStatus
                lbl_DetailedStatusInformation.Visible = True
                pbx_ErrorCategoryIcon.Visible = True
                pbx_Border.Visible = True
                lbl_ErrorCategory.Visible = True
                lbl_ErrorCategoryDetails.Visible = True
                rtb_DiagText.Visible = True
        End Select
    End Sub
    ''' <summary>
    ''' Rebuilds the whole tree from the current argument values. Each group returns a subtree of
    ''' its active statuses, and every child is moved under one of seven category roots according to
    ''' its ErrorCategory.
    ''' </summary>
    Private Sub BuildTree()
        Dim infoRootNode As New TreeNode(Me.Translator.GetEntry(NAME_INFORMATION))
        Dim warningRootNode As New TreeNode(Me.Translator.GetEntry(NAME_WARNING))
        Dim errorRootNode As New TreeNode(Me.Translator.GetEntry(NAME_ERROR))
        Dim maintRootNode As New TreeNode(Me.Translator.GetEntry(NAME_MAINTENANCE_REQUIRED))
        Dim outspecRootNode As New TreeNode(Me.Translator.GetEntry(NAME_OUT_OF_SPEC))
        Dim funccheckRootNode As New TreeNode(Me.Translator.GetEntry(NAME_FUNCTION_CHECK))
        Dim failureRootNode As New TreeNode(Me.Translator.GetEntry(NAME_DEVICE_FAILURE))

        ' Each root uses the same image index for its normal, selected and state images. Its Tag
        ' holds the eErrorCategory value, which lets AfterSelect tell a category root from a
        ' single-status leaf.
        infoRootNode.SelectedImageIndex = eIconIndex.iiInformation
        infoRootNode.StateImageIndex = eIconIndex.iiInformation
        infoRootNode.ImageIndex = eIconIndex.iiInformation
        infoRootNode.Tag = CGlobals.eErrorCategory.ecInformation
        warningRootNode.SelectedImageIndex = eIconIndex.iiWarning
        warningRootNode.StateImageIndex = eIconIndex.iiWarning
        warningRootNode.ImageIndex = eIconIndex.iiWarning
        warningRootNode.Tag = CGlobals.eErrorCategory.ecWarning
        errorRootNode.SelectedImageIndex = eIconIndex.iiError
        errorRootNode.StateImageIndex = eIconIndex.iiError
        errorRootNode.ImageIndex = eIconIndex.iiError
        errorRootNode.Tag = CGlobals.eErrorCategory.ecError
        maintRootNode.SelectedImageIndex = eIconIndex.iiMaintenanceRequireed
        maintRootNode.StateImageIndex = eIconIndex.iiMaintenanceRequireed
        maintRootNode.ImageIndex = eIconIndex.iiMaintenanceRequireed
        maintRootNode.Tag = CGlobals.eErrorCategory.ecMaintenanceRequireed
        outspecRootNode.SelectedImageIndex = eIconIndex.iiOutOfSpecification
        outspecRootNode.StateImageIndex = eIconIndex.iiOutOfSpecification
        outspecRootNode.ImageIndex = eIconIndex.iiOutOfSpecification
        outspecRootNode.Tag = CGlobals.eErrorCategory.ecOutOfSpecification
        funccheckRootNode.SelectedImageIndex = eIconIndex.iiFunctionCheck
        funccheckRootNode.StateImageIndex = eIconIndex.iiFunctionCheck
        funccheckRootNode.ImageIndex = eIconIndex.iiFunctionCheck
        funccheckRootNode.Tag = CGlobals.eErrorCategory.ecFunctionCheck
        failureRootNode.SelectedImageIndex = eIconIndex.iiDeviceFailure
        failureRootNode.StateImageIndex = eIconIndex.iiDeviceFailure
        failureRootNode.ImageIndex = eIconIndex.iiDeviceFailure
        failureRootNode.Tag = CGlobals.eErrorCategory.ecDeviceFailure

        ' Clears the old nodes first, so each rebuild replaces the tree rather than adding to it.
        tvw_ActiveDiagnosisValues.Nodes.Clear()

        Dim nCount, nCount1 As Integer
        Dim currentSubTree As TreeNode
        Dim entry As CDiagnosisSingleStatus

        For nCount = 0 To m_StatusGroups.Length - 1
            ' The argument value is converted to Long and handed to the group, which decides which
            ' of its statuses are active and returns them as child nodes.
            currentSubTree = m_StatusGroups(nCount).GetDiagnosisTreeNode(CLng(Me.FunctionArguments(nCount * NUM_OF_PARAMETER_GRP_ITEMS + PARAMETER_OFFSET).Value))
            If currentSubTree.Nodes.Count > 0 Then
                For nCount1 = 0 To currentSubTree.Nodes.Count - 1
                    ' Every child node is expected to carry a CDiagnosisSingleStatus in its Tag.
                    ' DirectCast throws if it carries anything else.
                    entry = DirectCast(currentSubTree.Nodes.Item(nCount1).Tag, CDiagnosisSingleStatus)
                    ' A child whose category matches none of the seven cases is left out of the
                    ' tree.
                    Select Case entry.ErrorCategory
                        Case CGlobals.eErrorCategory.ecInformation
                            infoRootNode.Nodes.Add(currentSubTree.Nodes.Item(nCount1))
                        Case CGlobals.eErrorCategory.ecWarning
                            warningRootNode.Nodes.Add(currentSubTree.Nodes.Item(nCount1))
                        Case CGlobals.eErrorCategory.ecError
                            errorRootNode.Nodes.Add(currentSubTree.Nodes.Item(nCount1))
                        Case CGlobals.eErrorCategory.ecMaintenanceRequireed
                            maintRootNode.Nodes.Add(currentSubTree.Nodes.Item(nCount1))
                        Case CGlobals.eErrorCategory.ecOutOfSpecification
                            outspecRootNode.Nodes.Add(currentSubTree.Nodes.Item(nCount1))
                        Case CGlobals.eErrorCategory.ecFunctionCheck
                            funccheckRootNode.Nodes.Add(currentSubTree.Nodes.Item(nCount1))
                        Case CGlobals.eErrorCategory.ecDeviceFailure
                            failureRootNode.Nodes.Add(currentSubTree.Nodes.Item(nCount1))
                    End Select
                Next
            End If
        Next

        ' Roots are added from most to least severe, failure first and information last, and a
        ' category with no active entries gets no root.
        If failureRootNode.Nodes.Count > 0 Then
            tvw_ActiveDiagnosisValues.Nodes.Add(failureRootNode)
        End If
        If funccheckRootNode.Nodes.Count > 0 Then
            tvw_ActiveDiagnosisValues.Nodes.Add(funccheckRootNode)
        End If
        If outspecRootNode.Nodes.Count > 0 Then
            tvw_ActiveDiagnosisValues.Nodes.Add(outspecRootNode)
        End If
        If maintRootNode.Nodes.Count > 0 Then
            tvw_ActiveDiagnosisValues.Nodes.Add(maintRootNode)
        End If
        If errorRootNode.Nodes.Count > 0 Then
            tvw_ActiveDiagnosisValues.Nodes.Add(errorRootNode)
        End If
        If warningRootNode.Nodes.Count > 0 Then
            tvw_ActiveDiagnosisValues.Nodes.Add(warningRootNode)
        End If
        If infoRootNode.Nodes.Count > 0 Then
            tvw_ActiveDiagnosisValues.Nodes.Add(infoRootNode)
        End If
        ' Rebuilding discards the selection, so the detail area is hidden again.
        SetControlVisibility(DisplayedValues.none)

    End Sub
    ''' <summary>
    ''' Counts the entries one level below the category roots. For example, two failure entries and
    ''' one warning entry give 2 + 1 = 3. Deeper nodes are not counted.
    ''' </summary>
    Private Function GetNumOfActiveEntries() As Integer
        Dim retVal As Integer = 0

        ' An empty tree returns 0, which happens after an error or before the first read
        ' completes.
        If tvw_ActiveDiagnosisValues.Nodes.Count > 0 Then
            Dim nCount As Integer
            For nCount = 0 To tvw_ActiveDiagnosisValues.Nodes.Count - 1
                retVal = retVal + tvw_ActiveDiagnosisValues.Nodes(nCount).Nodes.Count
            Next
        End If

        Return retVal
    End Function
#End Region
#Region "Events"
    ''' <summary>
    ''' Besides the base translation, this method caches the two detail headings, passes the
    ''' language on to each status group, and then rebuilds the tree so the root and entry texts
    ''' appear in the new language.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        lbl_CurrentStatusDisplay.Text = Me.Translator.GetEntry(NAME_CURRENT_STATUS_DISPLAY)
        ' This text is reused in CDiagnosis_CommTransactionsFinished as the prefix of the
        ' active-entry count.
        lbl_StatusUpdated.Text = Me.Translator.GetEntry(NAME_STATUS_UPDATED)
        lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_ERROR_CATEGORY)
        lbl_DetailedStatusInformation.Text = Me.Translator.GetEntry(NAME_DETAILED_STATUS_INFORMATION)

        m_StatusDescriptionText = Me.Translator.GetEntry(NAME_STATUS_DESCRIPTION)
        m_MeasuresToSolveText = Me.Translator.GetEntry(NAME_MEASURES_TO_SOLVE)

        btn_ReadFromDevice.Text = Me.Translator.GetEntry(NAME_BUTTON_READ_FROM_DEVICE)

        Dim nCount As Integer
        For nCount = 0 To m_StatusGroups.Length - 1
            m_StatusGroups(nCount).SetLanguage(a_strLanguage)
        Next

        ' Rebuilding here also resets the selection and hides the detail area.
        BuildTree()

    End Sub
    ''' <summary>
    ''' The type of the selected node's Tag sets the layout. A CDiagnosisSingleStatus tag gives the
    ''' full description, a boxed eErrorCategory gives the category header only, and a node with no
    ''' Tag hides everything.
    ''' </summary>
    Private Sub tvw_ActiveDiagnosisValues_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvw_ActiveDiagnosisValues.AfterSelect
        If tvw_ActiveDiagnosisValues.SelectedNode IsNot Nothing Then
            If tvw_ActiveDiagnosisValues.SelectedNode.Tag IsNot Nothing Then
                If TypeOf (tvw_ActiveDiagnosisValues.SelectedNode.Tag) Is CDiagnosisSingleStatus Then
                    Dim selectedSingle As CDiagnosisSingleStatus = DirectCast(tvw_ActiveDiagnosisValues.SelectedNode.Tag, CDiagnosisSingleStatus)

                    lbl_ErrorCategoryDetails.Text = selectedSingle.DiagText

                    ' Clears the box before writing, so text from a previous selection does not
                    ' stay.
                    rtb_DiagText.Text = String.Empty

                    ' SelectionFont is set before each AppendText so the appended text takes that
                    ' font. This gives a bold heading followed by normal body text for each
                    ' section.
                    rtb_DiagText.SelectionFont = m_BoldFont
                    rtb_DiagText.AppendText(m_StatusDescriptionText & vbNewLine)
                    rtb_DiagText.SelectionFont = m_NormalFont
                    ' Three line breaks leave a visible gap between the description section and
                    ' the measures section.
                    rtb_DiagText.AppendText(selectedSingle.DiagDescription & vbNewLine & vbNewLine & vbNewLine)

                    rtb_DiagText.SelectionFont = m_BoldFont
                    rtb_DiagText.AppendText(m_MeasuresToSolveText & vbNewLine)
                    rtb_DiagText.SelectionFont = m_NormalFont
                    rtb_DiagText.AppendText(selectedSingle.DiagMeasuresToSolve & vbNewLine)
                    ' For a single status the category is taken from its IconIndex rather than its
                    ' ErrorCategory. Error and device failure both show the NE107_Failure image.
                    Select Case selectedSingle.IconIndex
                        Case eIconIndex.iiError
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_ERROR)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_Failure
                        Case eIconIndex.iiWarning
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_WARNING)
                            pbx_ErrorCategoryIcon.Image = My.Resources.Warning
                        Case eIconIndex.iiInformation
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_INFORMATION)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_Information
                        Case eIconIndex.iiMaintenanceRequireed
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_MAINTENANCE_REQUIRED)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_MaintenanceRequired
                        Case eIconIndex.iiOutOfSpecification
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_OUT_OF_SPEC)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_OutOfSpec
                        Case eIconIndex.iiFunctionCheck
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_FUNCTION_CHECK)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_FunctionCheck
                        Case eIconIndex.iiDeviceFailure
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_DEVICE_FAILURE)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_Failure
                    End Select
                    SetControlVisibility(DisplayedValues.SingleStatus)

                ElseIf TypeOf (tvw_ActiveDiagnosisValues.SelectedNode.Tag) Is CGlobals.eErrorCategory Then

                    ' The Tag holds a boxed enum, so it is converted to Integer before being
                    ' compared with the eErrorCategory cases.
                    Select Case CInt(tvw_ActiveDiagnosisValues.SelectedNode.Tag)
                        Case CGlobals.eErrorCategory.ecError
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_ERROR)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_Failure
                        Case CGlobals.eErrorCategory.ecWarning
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_WARNING)
                            pbx_ErrorCategoryIcon.Image = My.Resources.Warning
                        Case CGlobals.eErrorCategory.ecInformation
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_INFORMATION)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_Information
                        Case CGlobals.eErrorCategory.ecMaintenanceRequireed
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_MAINTENANCE_REQUIRED)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_MaintenanceRequired
                        Case CGlobals.eErrorCategory.ecOutOfSpecification
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_OUT_OF_SPEC)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_OutOfSpec
                        Case CGlobals.eErrorCategory.ecFunctionCheck
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_FUNCTION_CHECK)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_FunctionCheck
                        Case CGlobals.eErrorCategory.ecDeviceFailure
                            lbl_ErrorCategory.Text = Me.Translator.GetEntry(NAME_DEVICE_FAILURE)
                            pbx_ErrorCategoryIcon.Image = My.Resources.NE107_Failure
                    End Select
                    SetControlVisibility(DisplayedValues.StatusGroup)

                End If
            Else
                ' This hides the detail area when the selected node has no Tag.
                SetControlVisibility(DisplayedValues.none)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The button starts a new read. ReadDiagnostics disables the button until one of the
    ''' completion handlers runs.
    ''' </summary>
    Private Sub btn_ReadFromDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ReadFromDevice.Click
        ReadDiagnostics()
    End Sub
    ''' <summary>
    ''' Runs after each external data update and enables or disables the form again, depending on
    ''' whether a communication object is present.
    ''' </summary>
    Private Sub CDiagnosis_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' On a successful read the tree is rebuilt from the new argument values. The status label then
    ''' shows the translated text with the number of active entries appended directly to it, for
    ''' example the label text followed by "3".
    ''' </summary>
    Private Sub CDiagnosis_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        BuildTree()
        btn_ReadFromDevice.Enabled = True
        lbl_StatusUpdated.ForeColor = Color.Black
        lbl_StatusUpdated.Text = Me.Translator.GetEntry(NAME_STATUS_UPDATED) & GetNumOfActiveEntries().ToString
        SetControlVisibility(DisplayedValues.none)
    End Sub
    ''' <summary>
    ''' On a failed read the tree is cleared rather than left with older results, and the red label
    ''' tells the user the values could not be read.
    ''' </summary>
    Private Sub CDiagnosis_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        btn_ReadFromDevice.Enabled = True
        lbl_StatusUpdated.ForeColor = Color.Red
        lbl_StatusUpdated.Text = Me.Translator.GetEntry(NAME_ERROR_READING_DIAGNOSIS)
        tvw_ActiveDiagnosisValues.Nodes.Clear()
        SetControlVisibility(DisplayedValues.none)
    End Sub

#End Region

End Class
