Option Explicit On
Imports System.Windows.Forms
Imports ProcessValueContainer.Interfaces


Public Class CContainerToolStripItemGroupAndTrendControl
    '########################################################
    '#                                                      #
    '#   For each processvalue group a toolstripmenuItem    #
    '#   which list number and process values in the group. #
    '#   The toolstripItems parent is the Editorpanel       #
    '#   in the VisuDockingChart                            #
    '#   Selecting or deselecting items should              #
    '#   show/hide the trendlines of the processvalues      #
    '########################################################

    Public m_ToolStripGroup As Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Both fields are public and writable, so any caller can re-pair the menu item and trend
    ''' control after construction.
    ''' </summary>
    Public m_MyTrendControl As ITrendControl

    
    ''' <summary>
    ''' Keeps both references exactly as passed, with no check for Nothing, so either field may
    ''' be Nothing.
    ''' </summary>
    Public Sub New(m_ToolStripGroup_ As ToolStripMenuItem, m_MyTrendControl_ As ITrendControl)
        m_ToolStripGroup = m_ToolStripGroup_
        m_MyTrendControl = m_MyTrendControl_
    End Sub


End Class
