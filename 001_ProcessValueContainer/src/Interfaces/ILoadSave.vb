' Defines a disposable component that loads data into, or saves it from, an IDataManagerLoadSave
' through a named file, and supplies the filters, default names and paths offered to the user.
Imports System.Windows.Forms
Imports JALDETO.GUI

Namespace Interfaces
    ''' <summary>
    ''' Inherits IDisposable, so whoever creates an implementation must dispose it after use.
    ''' </summary>
    Public Interface ILoadSave
        Inherits IDisposable

        'Load only Data, this Data are MEASDATA?
        Sub Load(ByVal myDataManager As IDataManagerLoadSave, ByVal Filename As String, ByVal FilterIndex As Integer)

        'Save only the Data with this Datamanager
        Sub Save(ByVal myDataManager As IDataManagerLoadSave, ByVal Filename As String, ByVal FilterIndex As Integer)

        ReadOnly Property LoadFilter() As String

        ReadOnly Property LoadDefaultpath() As String

        ReadOnly Property SaveFilter() As String

        ReadOnly Property DefaultFileType() As String

        ReadOnly Property DefaultFileName() As String

        ReadOnly Property SaveDefaultpath() As String

        Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
    End Interface
End Namespace
