' Derives visibility, selectability and write access for device parameters or tree items from a
' flat argument array, where marker entries such as SELECTOR_START/SELECTOR_END,
' PARAMETER_START/PARAMETER_END and COPY_PARAMETER_START/COPY_PARAMETER_END delimit sections.
' ParameterValidation walks a list of parameters, each followed by ID-less keyword and dependency
' entries, and writes flags back into the same array. ComboboxValidation handles one parameter and
' also returns a comma-joined string of allowed values. Both read the user level from the first
' argument and collect the selector arguments; for each dependency entry they match the selector's
' current integer value against a value list and feed the entry's groups to two GroupManagement
' instances, whose hasGroups results decide writability. CalculateGlobalComboboxDependency runs
' the same matching over a sub-range for ComboboxValidation, and errors are shown through the
' environment's ShowMessage and turned into a False or Nothing return.
Imports System.Windows.Forms
Imports IKS.DTM.PrivateFunctions


Namespace PrFunc_HART45Optiswirl4200
    ''' <summary>
    ''' Validation checks contains all tests for get a correct working combobox
    ''' </summary>
    Class CValidation

        ''' <summary>
        ''' This variable is the access level neccessary for this function. 
        ''' If an higher level is the max access level the min access level will be set in the function.
        ''' If the higher level is only one elemnt of the module the access level wiil note increased.
        ''' </summary>
        Const MIN_ACCESS_LEVEL As Integer = 2


        ''' <summary>
        ''' Positions inside a semicolon-separated dependency entry as read by
        ''' CalculateGlobalComboboxDependency: part 0 is the selector ID, part 1 the comma list of
        ''' selector values, part 2 the pipe-separated groups, e.g. "SEL1;0,1,2;A|B|C".
        ''' </summary>
        Const SINGLEPARAMETER_SELECTOR_ID_PARAMETER_DEPENDENCY_INDEX As Integer = 0
        Const SINGLEPARAMETER_SPECIAL_INFORMATION_MARK_INDEX As Integer = 0
        Const SINGLEPARAMETER_SPECIAL_INFORMATION_INDEX As Integer = 1
        Const SINGLEPARAMETER_POSSIBLE_HART_VALUES_INDEX As Integer = 1
        Const SINGLEPARAMETER_GROUP_DEPENDENCY_INFORMATION_INDEX As Integer = 2



        ''' <summary>
        ''' ComboboxValidation reads its dependency entries with literal indexes that follow a
        ''' four-part layout: part 0 selector ID, part 1 the entry's own value that may go into the
        ''' range list, part 2 the comma list of selector values, part 3 the pipe-separated groups.
        ''' </summary>
        Const COMBOBOX_SELECTOR_ID_COMBOBOX_DEPENDENCY_INDEX As Integer = 0

        ''' <summary>
        ''' Index of the special mark in combobox
        ''' </summary>
        Const COMBOBOX_SPECIAL_INFORMATION_MARK_INDEX As Integer = 0

        ''' <summary>
        ''' Index of the special information in combobox
        ''' </summary>
        Const COMBOBOX_SPECIAL_INFORMATION_INDEX As Integer = 1

        ''' <summary>
        ''' Index of the own Hart Value List at combobox parameter calculation
        ''' </summary>
        Const COMBOBOX_SELECTOR_OWN_HART_VALUE_COMBOBOX_DEPENDENCY As Integer = 1

        ''' <summary>
        ''' Index of the selector values at combobox parameter calculation
        ''' </summary>
        Const COMBOBOX_SELECTOR_VALUE_COMBOBOX_DEPENDENCY As Integer = 2

        ''' <summary>
        ''' Index of the group dependency information index
        ''' </summary>
        Const COMBOBOX_GROUP_DEPENDENCY_INFORMATION_INDEX As Integer = 3

        ''' <summary>
        ''' Function check validation parameters
        ''' </summary>
        Public Shared Function ParameterValidation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean


            '/* COPY_PARAMETER_START */

            Dim copyStart As Integer = SimpleHelpFunctions.ArgIndex(a_args, "COPY_PARAMETER_START") + 1
            ' Both markers are excluded, so the copy range covers only the entries strictly
            ' between them; with the markers at positions 3 and 8 the range is 4 to 7.
            Dim copyEnd As Integer = SimpleHelpFunctions.ArgIndex(a_args, "COPY_PARAMETER_END") - 1

            ' Entries are taken as pairs: each entry's value is copied onto the entry right after
            ' it, so with the range 4 to 7 the value at 4 goes to 5 and the value at 6 goes to 7.
            For index As Integer = copyStart To copyEnd Step 2
                a_args(index + 1).Value = a_args(index).Value
            Next

            '/* EXTRACT USER ACCESS LEVEL */
            Dim ILevel As Integer = 0
            ' The first argument carries the user's access level; if it cannot be read as an
            ' integer the level falls back to 0, the lowest level.
            Try
                ILevel = a_args(0).IntValue

            Catch ex As Exception
                ILevel = 0

            End Try

            'Global group variable is used to show if a parameter has to be visible
            '                      if a parameter has to be invisible
            '                      if a parameter has to be readonly

            Dim JSelectors As New Collection

            ' Both managers are cleared at the start of every parameter, so group state never
            ' carries over from one parameter to the next; the global one receives every group
            ' listed by the parameter's dependency entries.
            Dim JGlobalGroupManagement As New GroupManagement
            Dim JSingleGroupManagement As New GroupManagement

            ' Selector arguments sit between SELECTOR_START and SELECTOR_END; they are gathered
            ' once and then looked up by ID for every dependency entry.
            For index As Integer = SimpleHelpFunctions.ArgIndex(a_args, "SELECTOR_START") + 1 To SimpleHelpFunctions.ArgIndex(a_args, "SELECTOR_END") - 1
                JSelectors.Add(a_args(index))
            Next

            Try

                ' Expected layout after PARAMETER_START: an argument with an ID (the parameter or
                ' tree item itself), then its ID-less entries, repeated until an entry whose value
                ' is PARAMETER_END. If PARAMETER_END is missing, the index runs past the array and
                ' the outer Catch reports it.
                Dim index As Integer = SimpleHelpFunctions.ArgIndex(a_args, "PARAMETER_START") + 1

                ' Each pass handles one parameter. The inner loop leaves index on the next
                ' argument with an ID or on the PARAMETER_END entry, and that entry ends this
                ' loop.
                While Not a_args(index).Value = "PARAMETER_END"

                    ' Stays True when the parameter has no dependency entries, so such a parameter
                    ' ends up writable.
                    Dim result As Boolean = True

                    ' Position of the parameter whose flags are written at the end of this pass;
                    ' index then moves on to its entries.
                    Dim tmp_index As Integer = index

                    index = index + 1

                    Dim tmp_name As String = ""

                    ' Set only by STANDARD_WRITABLE;True. Only together with a granted access
                    ' level does it clear Invisible and allow Selectable.
                    Dim tmp_Must_be_protected As Boolean = False

                    '/* ACCESS LEVEL VARIABLE */
                    Dim JaccessOK As Boolean = False

                    ' Taken from ID_TYPE. It must be exactly Parameter_ID or TreeTable_ID (the
                    ' comparison is case-sensitive), otherwise flag setting throws further down.
                    Dim JInfoText As String = ""


                    ' Here starts the group calculation
                    Try

                        'Parameter validation only for parameter functions 
                        '--> Organise the dependency thanks of hart version and of model type

                        '/* SINGLE PARAMETER DEPENDENCY FUNCTION IS NECESSARY */


                        JGlobalGroupManagement.clear()
                        ' Clearing here makes the group calculation per parameter; without it,
                        ' groups from a previous parameter would decide this parameter's write
                        ' access.
                        JSingleGroupManagement.clear()

                        ' Only ID-less entries belong to the current parameter; the first argument
                        ' with an ID is the next parameter.
                        While a_args(index).ID = ""

                            ' Entries are either keyword;value pairs or dependency entries of the
                            ' form selector;values;groups.
                            Dim R As String() = a_args(index).Value.Split(";")
                            ' Marks a recognised keyword; any entry left unmarked is treated as a
                            ' dependency entry.
                            Dim LParameterInformationOK As Boolean = False

                            '/* BEGIN SPECIAL INFORMATION EXTRACTION PARAMETER */

                            If R(0) = "OWN_TABLE_NAME" Then

                                ' A keyword with no value part is accepted and leaves the table
                                ' name empty.
                                If R.Length > 1 Then
                                    tmp_name = R(1)
                                End If

                                LParameterInformationOK = True
                            End If

                            ' Only the value is kept; it selects which of the two flag sets is
                            ' read and written below.
                            If R(0) = "ID_TYPE" Then
                                If R.Length > 1 Then
                                    JInfoText = R(1)
                                End If

                                LParameterInformationOK = True
                            End If
                            ' ELEMENT_REFERENCE, PARAMETER_ID, RESERVED and
                            ' PARAMETER_FUNCTION_REFERENCE are accepted and skipped so that they
                            ' are not mistaken for dependency entries.
                            If R(0) = "ELEMENT_REFERENCE" Then

                                LParameterInformationOK = True
                            End If
                            If R(0) = "PARAMETER_ID" Then

                                LParameterInformationOK = True
                            End If
                            If R(0) = "RESERVED" Then

                                LParameterInformationOK = True
                            End If


                            If R(0) = "PARAMETER_FUNCTION_REFERENCE" Then

                                LParameterInformationOK = True
                            End If

                            If R(0) = "ACCESS_LEVEL" Then

                                If R.Length > 1 Then

                                    ' Any parameter with an ACCESS_LEVEL raises the working level
                                    ' to at least 2. ILevel is not reset, so the raise holds for
                                    ' all later parameters; with a_args(0) = 1 the level becomes
                                    ' 2.
                                    If ILevel < 2 Then
                                        ILevel = 2
                                    End If


                                    ' Levels map USER 0, OPERATOR 1, EXPERT 2, SERVICE 3, FACTORY
                                    ' 4; FOLDER, SEPERATOR and unknown names stay at 0.
                                    Dim prLevel As Integer = 0

                                    If R(1) = "USER" Then
                                        prLevel = 0
                                    End If
                                    If R(1) = "OPERATOR" Then
                                        prLevel = 1
                                    End If
                                    If R(1) = "EXPERT" Then
                                        prLevel = 2
                                    End If
                                    If R(1) = "SERVICE" Then
                                        prLevel = 3
                                    End If
                                    If R(1) = "FACTORY" Then
                                        prLevel = 4
                                    End If


                                    If R(1) = "FOLDER" Then
                                        prLevel = 0

                                    End If
                                    If R(1) = "SEPERATOR" Then
                                        prLevel = 0

                                    End If

                                    ' Access is granted when the required level does not exceed
                                    ' the user level: with ILevel 2, EXPERT passes and SERVICE
                                    ' fails. A parameter without ACCESS_LEVEL keeps JaccessOK
                                    ' False and is made invisible below.
                                    If (prLevel <= ILevel) Then
                                        JaccessOK = True
                                    Else
                                        JaccessOK = False
                                    End If
                                End If

                                LParameterInformationOK = True
                            End If

                            If R(0) = "STANDARD_WRITABLE" Then

                                If R.Length > 1 Then
                                    ' Only the exact text True sets the flag; other casing or any
                                    ' other text leaves it False.
                                    If R(1) = "True" Then
                                        tmp_Must_be_protected = True
                                    End If
                                End If

                                LParameterInformationOK = True
                            End If

                            ' The inner loop stops without advancing index, so when the entry's
                            ' whole value is PARAMETER_END the outer loop sees it and ends.
                            If R(0) = "PARAMETER_END" Then
                                'Go on with the flags of this parameter

                                Exit While
                            End If

                            ' Dependency entry: part 0 names a selector, part 1 lists its values
                            ' separated by commas, part 2 lists groups separated by pipes. An
                            ' entry without part 1 throws IndexOutOfRange here, and the Catch
                            ' below reports it.
                            If Not LParameterInformationOK Then

                                '/* END SPECIAL INFORMATION EXTRACTION SINGLE PARAMETER */


                                Dim J() As String = R(1).Split(",")

                                Dim JFound As Boolean = False
                                Dim JSelector As IFunctionArgument = Nothing

                                ' Linear search; the first selector with a matching ID is used.
                                For Each S As IFunctionArgument In JSelectors
                                    If S.ID = R(0) Then
                                        JSelector = S
                                        JFound = True
                                        Exit For
                                    End If
                                Next

                                ' An unknown selector ID ends the whole validation through the
                                ' Catch below, which shows the message and returns False.
                                If Not JFound Then

                                    index = index + 1
                                    Throw New Exception("Selector not found!")
                                End If

                                Dim param_groups() As String
                                ' A dependency entry needs all three parts; with only two,
                                ' validation ends with the message Missing special dependency.
                                If R.Length >= 3 Then
                                    param_groups = R(2).Split("|")
                                Else
                                    Throw New Exception("Missing special dependency")
                                End If



                                ' JB becomes the position of the selector's current value in the
                                ' value list: with values 0,4,7 and a selector value of 4, JB is
                                ' 1. With duplicate values the last match wins, and a non-numeric
                                ' value makes CInt throw.
                                Dim JB As Integer = -1
                                For JA As Integer = 0 To J.Length - 1
                                    If JSelector.IntValue = CInt(J(JA)) Then
                                        JB = JA
                                    End If
                                Next

                                'Here invisible and unused groups will be defined
                                If (JB <> -1) Then
                                    ' Order matters here: addValidGroupsWithCheck receives the
                                    ' global manager before addAllGroups adds this entry's groups
                                    ' to it, so the check sees only groups from earlier entries of
                                    ' the same parameter.
                                    JSingleGroupManagement.addValidGroupsWithCheck(param_groups, JB, JGlobalGroupManagement)
                                    JSingleGroupManagement.subInvertedGroupsIfAvailableExist(param_groups, JB)
                                    JGlobalGroupManagement.addAllGroups(param_groups)
                                Else
                                    ' No listed value matched the selector, so the entry's groups
                                    ' go to subAllSpecifiedGroups on the single manager, while the
                                    ' global manager still receives them.
                                    JSingleGroupManagement.subAllSpecifiedGroups(param_groups)
                                    JGlobalGroupManagement.addAllGroups(param_groups)
                                End If

                                'Checking if a parameters has to be editable or not
                                If Not JGlobalGroupManagement.hasGroups() Then
                                    'writable
                                    result = True
                                Else
                                    'is actually not writable
                                    If JSingleGroupManagement.hasGroups() Then
                                        'is actually writable
                                        result = True
                                    Else
                                        'not writable
                                        result = False
                                    End If
                                End If


                                ' result is recomputed after every entry from the accumulated
                                ' managers, so after the loop it reflects all of the parameter's
                                ' entries: writable when the global manager holds no groups,
                                ' otherwise only when the single manager still holds some.
                                index = index + 1


                            Else
                                ' Keyword entries also advance by one; the loop then re-checks the
                                ' ID of the next argument.
                                index = index + 1
                            End If


                        End While


                    Catch excpt As Exception
                        'Exception at parameter validation
                        Dim MethodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
                        Dim ErrorText As String

                        ' The message names the table taken from OWN_TABLE_NAME. Returning here
                        ' stops the whole validation, so earlier parameters keep their new flags
                        ' and later ones keep their old flags.
                        ErrorText = "Error: Test versus single dependency in table: " & _
                                        tmp_name & " " & Chr(13) & Chr(10) & "Source:  " & _
                                        excpt.Source & Chr(13) & Chr(10) & "Message: " & excpt.Message

                        a_env.ShowMessage(ErrorText, "Exception occured in Function " & MethodName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        Return False

                    End Try


                    ' Flags are read from, and written back to, the parameter argument itself;
                    ' ID_TYPE decides which of the two flag sets is used.
                    Dim entrys_found As Boolean = False
                    ' Nothing gives the enum its zero value, meaning no flags set, for the flag
                    ' type that is not in use.
                    Dim tmp_flags As TParameterFlags = Nothing

                    'SET PARAMETER FLAGS
                    If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                        tmp_flags = a_args(tmp_index).ParameterFlags
                        entrys_found = True
                    End If


                    Dim tmp_table_flags As TTreeItemFlags = Nothing

                    'SET TREE TABLE FLAGS
                    If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                        tmp_table_flags = a_args(tmp_index).TreeItemFlags
                        entrys_found = True
                    End If

                    ' Neither known ID type was given. This throw is outside the inner Try, so the
                    ' outer Catch reports it and returns False.
                    If Not entrys_found Then
                        Throw New Exception("The Kind of the ID could not be found at single parameter calculation in table: " & tmp_name)
                    End If


                    'CLEAR INVISIBILITY FLAG
                    If (JaccessOK) And (tmp_Must_be_protected) Then

                        ' Invisible is cleared only for accessible, standard-writable parameters.
                        ' Accessible parameters without STANDARD_WRITABLE True keep whatever
                        ' Invisible state they already had.
                        If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                            tmp_flags = tmp_flags And Not (TParameterFlags.Invisible)
                        End If

                        If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                            tmp_table_flags = tmp_table_flags And Not (TTreeItemFlags.Invisible)
                        End If
                    End If

                    'SET INVISIBILITY FLAG
                    If (Not JaccessOK) Then

                        ' Any parameter whose required level exceeds the user level is hidden,
                        ' regardless of its group result.
                        If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                            tmp_flags = tmp_flags Or TParameterFlags.Invisible
                        End If

                        If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                            tmp_table_flags = tmp_table_flags Or TTreeItemFlags.Invisible
                        End If
                    End If


                    'SET SELECTABLE
                    If result And (JaccessOK) And (tmp_Must_be_protected) Then

                        ' Selectable needs all three conditions. The block below clears it in
                        ' every other case, so Selectable is always decided one way or the other.
                        If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                            tmp_flags = tmp_flags Or TParameterFlags.Selectable
                        End If

                        If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                            tmp_table_flags = tmp_table_flags Or TTreeItemFlags.Selectable
                        End If

                    End If


                    'SET NOT SELECTABLE 
                    If Not result Or Not JaccessOK Or Not tmp_Must_be_protected Then

                        ' This is the exact complement of the condition above; for example, an
                        ' accessible standard-writable parameter whose groups deny writing (result
                        ' False) loses Selectable.
                        If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                            tmp_flags = tmp_flags And Not (TParameterFlags.Selectable)
                        End If

                        If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                            tmp_table_flags = tmp_table_flags And Not (TTreeItemFlags.Selectable)
                        End If
                    End If

                    'SET WRITABLE 
                    If result Then
                        ' Writeable follows only the group result and does not depend on the
                        ' access level, so an invisible parameter can still carry Writeable.
                        If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                            tmp_flags = tmp_flags Or TParameterFlags.Writeable
                        End If

                        If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                            tmp_table_flags = tmp_table_flags Or TTreeItemFlags.Writeable
                            entrys_found = True
                        End If
                    Else
                        If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                            tmp_flags = tmp_flags And Not (TParameterFlags.Writeable)
                        End If

                        If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                            tmp_table_flags = tmp_table_flags And Not (TTreeItemFlags.Writeable)
                        End If
                    End If

                    'SET FLAGS
                    If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                        ' Writing back into a_args is how the caller receives the outcome; the
                        ' Boolean return only signals whether validation finished.
                        a_args(tmp_index).ParameterFlags = tmp_flags
                    End If

                    'SET TABLE FLAGS
                    If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                        a_args(tmp_index).TreeItemFlags = tmp_table_flags
                    End If

                End While

                ' Reached once PARAMETER_END ends the loop; every parameter before it has had its
                ' flags written.
                Return True


            Catch ex As Exception
                'Exception occured in  
                Dim MethodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
                ' Any exception outside the inner Try, including an index running past the array,
                ' is reported here and the method returns False.
                Dim ErrorText As String = "Error: Validate parameter dependencies" & vbCrLf & "Source:  " _
                & ex.Source & vbCrLf & "Message: " & ex.Message

                a_env.ShowMessage(ErrorText, "An Exception occured in Function OptiswirlParameterValidation", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Return False

            End Try
        End Function


        ''' <summary>
        ''' Calculation of the global groups deepen on combobox parameters
        ''' </summary>
        Public Shared Function CalculateGlobalComboboxDependency(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment, _
            ByVal StartIndex As Integer, ByVal EndIndex As Integer, ByVal selectors As Collection, ByVal debugInfo As String) As Boolean

            ' Returned unchanged as True when StartIndex exceeds EndIndex, that is, when the block
            ' holds no entries.
            Dim result As Boolean = True

            ' The managers are shared by all entries in the range, so the whole block is evaluated
            ' as one group calculation, unlike the per-run clearing in ComboboxValidation.
            Dim JGlobalGroupManagement As New GroupManagement
            Dim JSingleGroupManagement As New GroupManagement


            ' The range is inclusive at both ends; ComboboxValidation passes the entries strictly
            ' between the START and END markers.
            For index As Integer = StartIndex To EndIndex

                '' Separate the different values by semicolon
                Dim entryParts() As String = a_args(index).Value.Split(";")

                '' Separate the list of possible values by comma
                Dim JPossibleValues() As String = entryParts(SINGLEPARAMETER_POSSIBLE_HART_VALUES_INDEX).Split(",")

                Dim JFound As Boolean = False
                Dim JSelector As IFunctionArgument = Nothing

                For Each S As IFunctionArgument In selectors
                    If S.ID = entryParts(SINGLEPARAMETER_SELECTOR_ID_PARAMETER_DEPENDENCY_INDEX) Then
                        JSelector = S
                        JFound = True
                        Exit For
                    End If
                Next

                ' No exception is caught in this method. An unknown selector, a missing part or a
                ' non-numeric value reaches ComboboxValidation, which reports it and returns
                ' Nothing.
                If Not JFound Then

                    index = index + 1
                    Throw New Exception("Selector not found!")

                End If

                Dim group_information_index As Integer = SINGLEPARAMETER_GROUP_DEPENDENCY_INFORMATION_INDEX

                Dim param_groups() As String

                ' Three parts are required: with the group index at 2, the check is Length >= 3.
                If entryParts.Length >= (SINGLEPARAMETER_GROUP_DEPENDENCY_INFORMATION_INDEX + 1) Then
                    param_groups = entryParts(group_information_index).Split("|")
                Else
                    Throw New Exception("Missing special dependency")
                End If

                ' Same matching as in ParameterValidation: the last position whose number equals
                ' the selector's value, or -1 if none matches.
                Dim JB As Integer = -1
                For JA As Integer = 0 To JPossibleValues.Length - 1
                    If JSelector.IntValue = CInt(JPossibleValues(JA)) Then
                        JB = JA
                    End If
                Next

                If (JB <> -1) Then
                    ' Same order as in ParameterValidation: the check against the global manager
                    ' runs before this entry's groups are added to it.
                    JSingleGroupManagement.addValidGroupsWithCheck(param_groups, JB, JGlobalGroupManagement)
                    JSingleGroupManagement.subInvertedGroupsIfAvailableExist(param_groups, JB)
                    JGlobalGroupManagement.addAllGroups(param_groups)
                Else
                    JSingleGroupManagement.subAllSpecifiedGroups(param_groups)
                    JGlobalGroupManagement.addAllGroups(param_groups)
                End If


                ' result is overwritten for each entry, so the returned value is the state after
                ' the last entry in the range, computed from groups accumulated across the whole
                ' range.
                If Not JGlobalGroupManagement.hasGroups() Then

                    'writable
                    result = True
                Else
                    'is actually not writable
                    If JSingleGroupManagement.hasGroups() Then
                        'is actually writable
                        result = True
                    Else
                        'not writable
                        result = False
                    End If
                End If
            Next

            JGlobalGroupManagement.clear()
            JSingleGroupManagement.clear()

            Return result

        End Function

        ''' <summary>
        ''' Combobox Validation function
        ''' </summary>
        Public Shared Function ComboboxValidation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String

            '/* EXTRACT USER ACCESS LEVEL */
            Dim ILevel As Integer = 0

            ' Same access level source as ParameterValidation: the first argument, or 0 if it
            ' cannot be read as an integer.
            Try
                ILevel = a_args(0).IntValue

            Catch ex As Exception
                ILevel = 0

            End Try

            'Global group variable is used to show if a parameter has to be visible
            '                      if a parameter has to be invisible
            '                      if a parameter has to be readonly

            Dim JGlobalGroupManagement As New GroupManagement
            Dim JSingleGroupManagement As New GroupManagement
            ' The selectors collected here are also handed to CalculateGlobalComboboxDependency
            ' for any global block.
            Dim JSelectors As New Collection
            For index As Integer = SimpleHelpFunctions.ArgIndex(a_args, "SELECTOR_START") + 1 To SimpleHelpFunctions.ArgIndex(a_args, "SELECTOR_END") - 1
                JSelectors.Add(a_args(index))
            Next


            Try
                '/*START FINDE BEGIN PARAMETER INDEX*/
                Dim index As Integer = SimpleHelpFunctions.ArgIndex(a_args, "SELECTOR_END") + 1

                ' tmp_index is fixed to the argument right after SELECTOR_END, and that argument
                ' receives the flags, so this method validates a single combobox parameter.
                Dim tmp_index As Integer = index

                Dim tmp_name As String = ""

                Dim tmp_Must_be_protected As Boolean = False

                '/* ACCESS LEVEL VARIABLE */
                Dim JaccessOK As Boolean = False

                Dim JInfoText As String = ""

                ' Collects the allowed values: each NO_DEPENDENCY value directly, plus part 1 of a
                ' run of dependency entries whose check passes. Joined with commas, they form the
                ' return value.
                Dim RangeList As New Collection

                '/* Result VARIABLE */
                Dim JCompleteResult As Boolean = True

                '/* Get Parameter start index */
                Do While Not a_args(index).Value = "PARAMETER_END"

                    ' Reset on each pass; a pass that processes dependency entries leaves here the
                    ' outcome after its last entry.
                    Dim ParameterOK As Boolean = True

                    '' Set the parameter entry booleans to Default...
                    Dim parameter_entry = True
                    Dim sub_str() As String = {}

                    Dim some_entry_in_selectors_found As Boolean = False

                    ' Each pass advances first, so the first pass reads the entry after the
                    ' parameter, and the loop test then checks the entry last read.
                    index = index + 1

                    Try
                        sub_str = a_args(index).Value.Split(";")

                        ''# SPECIAL INFORMATION EXTRACTION PARAMETER */
                        ''# NOTE: This must be implemented in to the function for multiple, combobox and single parameter dependency function */
                        Dim LParameterInformationOK As Boolean = False
                        '/* BEGIN SPECIAL INFORMATION EXTRACTION COMBOBOX */

                        If (a_args(index).ID = "") And (sub_str(0) = "ELEMENT_REFERENCE") Then

                            LParameterInformationOK = True
                        End If

                        ' Every keyword check also requires an empty ID. By the run loop's
                        ' condition, an argument with an ID is not a dependency entry either, so
                        ' it is skipped.
                        If (a_args(index).ID = "") And (sub_str(0) = "PARAMETER_ID") Then

                            LParameterInformationOK = True

                        End If

                        ' NO_DEPENDENCY;v adds v to the range list without any selector check.
                        If (a_args(index).ID = "") And (sub_str(0) = "NO_DEPENDENCY") Then

                            If sub_str.Length > 1 Then

                                ' The literal value BUG!!! makes the method return an empty range
                                ' string at once, before any flags are written.
                                If sub_str(1) = "BUG!!!" Then
                                    Return ""
                                End If

                                ''## No checks are needed in NO_DEPENDENCY only entry of elements*/

                                RangeList.Add(sub_str(1))
                            End If

                            LParameterInformationOK = True

                        End If

                        If (a_args(index).ID = "") And (sub_str(0) = "OWN_TABLE_NAME") Then

                            If sub_str.Length > 1 Then
                                tmp_name = sub_str(1)
                            End If

                            LParameterInformationOK = True
                        End If

                        If (a_args(index).ID = "") And (sub_str(0) = "ID_TYPE") Then
                            If sub_str.Length > 1 Then
                                JInfoText = sub_str(1)
                            End If

                            LParameterInformationOK = True
                        End If

                        If (a_args(index).ID = "") And (sub_str(0) = "ELEMENT_REFERENCE") Then

                            LParameterInformationOK = True
                        End If

                        If (a_args(index).ID = "") And (sub_str(0) = "RESERVED") Then

                            LParameterInformationOK = True
                        End If

                        ' A global block runs from this START entry to the next
                        ' GLOBAL_COMBOBOX_DEPENDENCY_END entry. Its result is kept in
                        ' JCompleteResult, and a False result makes the parameter neither
                        ' selectable nor writable, whatever ranges are found.
                        If (a_args(index).ID = "") And (sub_str(0) = "GLOBAL_COMBOBOX_DEPENDENCY_START") Then

                            Dim Info As String = a_args(index).Value
                            Dim parameters As String = a_args(index + 1).Value
                            Dim values As String = a_args(index + 2).Value

                            ' The block's first entry is the one right after START.
                            Dim globalDependencyStart As Integer = index + 1
                            Dim globalDependencyEnd As Integer

                            ' Scans forward to the END marker without evaluating anything; if the
                            ' END marker is missing, index runs past the array and the outer Catch
                            ' reports it.
                            While Not sub_str(0) = "GLOBAL_COMBOBOX_DEPENDENCY_END"

                                index = index + 1
                                sub_str = a_args(index).Value.Split(";")

                            End While

                            ' END itself is excluded. index stays on END, and the next pass steps
                            ' past it.
                            globalDependencyEnd = index - 1
                            LParameterInformationOK = True

                            Try
                                ' A later global block would overwrite JCompleteResult, so only
                                ' the last block's result counts.
                                JCompleteResult = CalculateGlobalComboboxDependency(a_args, a_env, _
                                    globalDependencyStart, globalDependencyEnd, JSelectors, tmp_name)

                            Catch excpt As Exception
                                'Exception at parameter validation
                                Dim MethodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
                                Dim ErrorText As String

                                ErrorText = "Error: Test versus combobox dependencies in Table: " & _
                                                tmp_name & " " & Chr(13) & Chr(10) & "Source:  " & _
                                                excpt.Source & Chr(13) & Chr(10) & "Message: " & excpt.Message

                                ' A failure inside the block is reported with the table name, and
                                ' the method returns Nothing rather than a range string.
                                a_env.ShowMessage(ErrorText, "Exception occured in Function CalculateGlobalComboboxDependency", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                                Return Nothing

                            End Try
                        End If

                        If (a_args(index).ID = "") And (sub_str(0) = "PARAMETER_FUNCTION_REFERENCE") Then

                            LParameterInformationOK = True
                        End If


                        ' Handled as in ParameterValidation, except that FOLDER and SEPERATOR are
                        ' not listed; like any other unknown name, they get level 0.
                        If (a_args(index).ID = "") And (sub_str(0) = "ACCESS_LEVEL") Then

                            If sub_str.Length > 1 Then


                                ' The raised level persists for the rest of the call.
                                If ILevel < 2 Then
                                    ILevel = 2
                                End If


                                Dim prLevel As Integer = 0

                                If sub_str(1) = "USER" Then
                                    prLevel = 0
                                End If
                                If sub_str(1) = "OPERATOR" Then
                                    prLevel = 1
                                End If
                                If sub_str(1) = "EXPERT" Then
                                    prLevel = 2
                                End If
                                If sub_str(1) = "SERVICE" Then
                                    prLevel = 3
                                End If
                                If sub_str(1) = "FACTORY" Then
                                    prLevel = 4
                                End If


                                ' With a_args(0) = 3, SERVICE (3) is granted and FACTORY (4) is
                                ' not.
                                If (prLevel <= ILevel) Then
                                    JaccessOK = True
                                Else
                                    JaccessOK = False
                                End If


                            End If

                            LParameterInformationOK = True

                        End If

                        ' Only the exact text True sets it; the parameter needs it to stay visible
                        ' and selectable.
                        If (a_args(index).ID = "") And (sub_str(0) = "STANDARD_WRITABLE") Then

                            If sub_str.Length > 1 Then
                                If sub_str(1) = "True" Then
                                    tmp_Must_be_protected = True

                                End If

                            End If

                            LParameterInformationOK = True

                        End If



                        ''# PARAMETER_END will be given to both the selectors and the ranges */

                        '/* SELECTOR PARAMETER DEPENDENCY FUNCTION IS NECESSARY */


                        ' Here starts the group calculation
                        ' for each selector invisible, unused and visible groups will be defined
                        JGlobalGroupManagement.clear()
                        ' The managers are cleared on every pass, so each run of consecutive
                        ' dependency entries is evaluated on its own.
                        JSingleGroupManagement.clear()

                        ' Runs over consecutive ID-less entries until PARAMETER_END or
                        ' NEXT_PARAMETER, and does not run at all when the current entry was a
                        ' keyword. Each entry has four parts: selector;ownValue;values;groups.
                        While a_args(index).ID = "" And (Not a_args(index).Value = "PARAMETER_END" And Not a_args(index).Value = "NEXT_PARAMETER") And LParameterInformationOK = False

                            sub_str = a_args(index).Value.Split(";")
                            ' Part 2 holds the comma-separated selector values; an entry with
                            ' fewer than three parts throws here, and the Catch below reports it.
                            Dim Q() As String = sub_str(2).Split(",")

                            Dim JFound As Boolean = False
                            Dim JSelector As IFunctionArgument = Nothing

                            For Each S1 As IFunctionArgument In JSelectors
                                If S1.ID = sub_str(0) Then
                                    JSelector = S1
                                    JFound = True
                                    Exit For
                                End If
                            Next

                            If Not JFound Then

                                index = index + 1
                                a_env.ShowMessage(("Selector not found"), "Global Function", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                            End If

                            Dim param_groups() As String
                            ' The group list is part 3, so four parts are required.
                            If sub_str.Length >= 4 Then
                                param_groups = sub_str(3).Split("|")
                            Else
                                Throw New Exception("Missing special dependency")
                            End If

                            ' Position of the selector's current value in part 2, with the last
                            ' match winning; for example, part 2 is 1,2,3 and the selector reads
                            ' 3, so JB is 2.
                            Dim JB As Integer = -1
                            For JA As Integer = 0 To Q.Length - 1
                                If JSelector.IntValue = CInt(Q(JA)) Then
                                    JB = JA
                                End If
                            Next

                            ' Same group operations, in the same order, as in ParameterValidation.
                            If (JB <> -1) Then
                                JSingleGroupManagement.addValidGroupsWithCheck(param_groups, JB, JGlobalGroupManagement)
                                JSingleGroupManagement.subInvertedGroupsIfAvailableExist(param_groups, JB)
                                JGlobalGroupManagement.addAllGroups(param_groups)
                            Else
                                JSingleGroupManagement.subAllSpecifiedGroups(param_groups)
                                JGlobalGroupManagement.addAllGroups(param_groups)
                            End If


                            ' ParameterOK after the last entry of the run decides whether the run
                            ' contributes a range value: it is True when the global manager holds
                            ' no groups or the single manager still holds some.
                            If Not JGlobalGroupManagement.hasGroups() Then

                                'writable
                                ParameterOK = True
                            Else
                                'is actually not writable
                                If JSingleGroupManagement.hasGroups() Then
                                    'is actually writable
                                    ParameterOK = True
                                Else
                                    'not writable
                                    ParameterOK = False
                                End If
                            End If


                            index = index + 1
                            ' parameter_entry is always True here, so any processed entry marks
                            ' the pass as having found selector entries.
                            If parameter_entry Then
                                some_entry_in_selectors_found = True
                            End If

                        End While




                    Catch excpt As Exception
                        'Exception at parameter validation
                        Dim MethodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
                        Dim ErrorText As String

                        ' Any failure while reading this parameter's entries is reported with the
                        ' table name, and the method returns Nothing.
                        ErrorText = "Error: Test versus combobox dependencies in Table: " & _
                                        tmp_name & " " & Chr(13) & Chr(10) & "Source:  " & _
                                        excpt.Source & Chr(13) & Chr(10) & "Message: " & excpt.Message

                        a_env.ShowMessage(ErrorText, "Exception occured in Function " & MethodName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        Return Nothing

                    End Try

                    '' Write the result into the range list, but only if a selector entry was found
                    If some_entry_in_selectors_found Then
                        ' sub_str still holds the run's last entry, so only its part 1 is added.
                        ' For example, entries SEL;5;0,1;A and SEL;6;2;B add 6 if the check after
                        ' the second entry passes. Stepping index back one makes the next pass
                        ' advance onto the entry that ended the run again; there no keyword
                        ' matches and the run loop does not start.
                        If ParameterOK Then
                            RangeList.Add(sub_str(1))
                            '' Here can be added additional selector attributes e.g. STANDARD_WRITEABLE...

                            index = index - 1

                        End If


                    End If
                    '/* STOP BUILD RANGE VALUES */

                Loop

                '/* STOP FINDE BEGIN PARAMETER INDEX*/

                '/* START SET PARAMETER FLAGS */
                Try
                    'SET PARAMETER FLAGS
                    If (a_args(index).ID = "") And (a_args(index).Value = "PARAMETER_END") Then

                        ' Range values are joined with commas: {"3","5"} gives "3,5," and the
                        ' trailing comma is then removed, giving "3,5".
                        Dim ranges As String = ""
                        Dim Ready As Boolean = False

                        For Each R As String In RangeList
                            ranges = ranges + R + ","
                            Ready = True
                        Next

                        ' Ready guards the removal, so an empty list yields an empty string
                        ' instead of failing on Remove(-1).
                        If Ready Then
                            ranges = ranges.Remove(ranges.Length - 1, 1)
                        End If

                        ' Flags are read from the argument after SELECTOR_END. An unknown ID_TYPE
                        ' leaves both flag values at zero and is caught when writability is set.
                        Dim tmp_flags As TParameterFlags = Nothing

                        If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                            tmp_flags = a_args(tmp_index).ParameterFlags
                        End If

                        Dim tmp_table_flags As TTreeItemFlags = Nothing

                        If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                            tmp_table_flags = a_args(tmp_index).TreeItemFlags
                        End If

                        'CLEAR INVISIBILITY FLAG
                        If (JaccessOK) And (tmp_Must_be_protected) Then

                            If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                                tmp_flags = tmp_flags And Not (TParameterFlags.Invisible)
                            End If

                            If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                                tmp_table_flags = tmp_table_flags And Not (TTreeItemFlags.Invisible)
                            End If
                        End If


                        'SET INVISIBILITY FLAG
                        If Not (JaccessOK) Or Not (tmp_Must_be_protected) Then

                            ' Unlike ParameterValidation, Invisible is set whenever access is
                            ' denied or STANDARD_WRITABLE is not True, so it is always decided
                            ' here.
                            If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                                tmp_flags = tmp_flags Or (TParameterFlags.Invisible)
                            End If

                            If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                                tmp_table_flags = tmp_table_flags Or (TTreeItemFlags.Invisible)
                            End If
                        End If


                        'SET SELECTABLE
                        If Not (ranges = "") And (JaccessOK) And (tmp_Must_be_protected) Then

                            ' Selectable requires at least one range value, granted access and
                            ' STANDARD_WRITABLE True. The clear below also applies when the global
                            ' block failed, and because it runs after the set, it wins.
                            If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                                tmp_flags = tmp_flags Or TParameterFlags.Selectable
                            End If

                            If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                                tmp_table_flags = tmp_table_flags Or TTreeItemFlags.Selectable
                            End If

                        End If


                        'SET NOT SELECTABLE
                        If (ranges = "") Or Not (JaccessOK) Or Not (tmp_Must_be_protected) Or Not (JCompleteResult) Then

                            If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                                tmp_flags = tmp_flags And Not (TParameterFlags.Selectable)
                            End If

                            If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                                tmp_table_flags = tmp_table_flags And Not (TTreeItemFlags.Selectable)
                            End If
                        End If

                        ' No range values, or a failed global block, makes the combobox read-only;
                        ' for example, if every run's check fails and there is no NO_DEPENDENCY
                        ' entry, ranges is empty.
                        If (ranges = "") Or Not (JCompleteResult) Then
                            'SET NOT WRITABLE
                            Dim result As Boolean = False


                            If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                                tmp_flags = tmp_flags And Not (TParameterFlags.Writeable)
                                result = True
                            End If

                            If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                                tmp_table_flags = tmp_table_flags And Not (TTreeItemFlags.Writeable)
                                result = True
                            End If

                            ' The ID_TYPE check sits in both branches; an unknown type throws, and
                            ' the Catch below returns Nothing.
                            If Not (result) Then
                                Throw New Exception("The Kind of the ID could not be found at combobox parameter calculation in table: " & tmp_name)
                            End If
                        Else
                            'SET WRITABLE
                            Dim result As Boolean = False

                            If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                                tmp_flags = tmp_flags Or (TParameterFlags.Writeable)
                                result = True
                            End If

                            If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                                tmp_table_flags = tmp_table_flags Or (TTreeItemFlags.Writeable)
                                result = True
                            End If
                            If Not (result) Then
                                Throw New Exception("The Kind of the ID could not be found at combobox parameter calculation in table: " & tmp_name)
                            End If
                        End If


                        'SET FLAGS
                        If String.Compare(JInfoText, "Parameter_ID") = 0 Then
                            a_args(tmp_index).ParameterFlags = tmp_flags
                        End If

                        'SET TABLE FLAGS
                        If String.Compare(JInfoText, "TreeTable_ID") = 0 Then
                            a_args(tmp_index).TreeItemFlags = tmp_table_flags
                        End If

                        ' The caller receives the range string; by this point the flags have
                        ' already been written back into a_args.
                        Return ranges
                    End If


                Catch ex As Exception
                    'Exception occured in  
                    Dim MethodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
                    Dim ErrorText As String = "Error: Building range values" & vbCrLf & "Source:  " _
                    & ex.Source & vbCrLf & "Message: " & ex.Message

                    ' Errors while setting flags are reported and return Nothing, which differs
                    ' from the empty string returned in the BUG!!! case.
                    a_env.ShowMessage(ErrorText, "An Exception occured with building range values ", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    Return Nothing

                End Try

            Catch ex As Exception

                'Exception occured in  
                Dim MethodName As String = System.Reflection.MethodInfo.GetCurrentMethod.Name
                ' Failures outside the inner handlers end here, for example an index running past
                ' the array.
                Dim ErrorText As String = "Error: Validate parameter dependencies" & vbCrLf & "Source:  " _
                & ex.Source & vbCrLf & "Message: " & ex.Message

                a_env.ShowMessage(ErrorText, "An Exception occured in Function OptiswirlComboboxValidation", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Return Nothing

            End Try

            ' Reached only when the entry that ended the loop has a non-empty ID, so no flags are
            ' written and no range string is returned.
            Return Nothing

        End Function


    End Class

End Namespace
