Imports System.Windows.Forms

Namespace PrFunc_HART45Optiswirl4200
  ''' <summary>
  ''' Class to check the ID of device and manufacturer
  ''' </summary>
<System.CLSCompliant(False)> _
Public Class CheckManufacturerAndDeviceID

  ''' <summary>
  ''' Both checks index their own argument array the same way: 0 is the read id, 1 the expected id,
  ''' 2 the name.
  ''' </summary>
  Private Const PARAM_MANUFACTURER_ID_READ As Int32 = 0
  Private Const PARAM_MANUFACTURER_ID_EXPECTED As Int32 = 1
  Private Const PARAM_MANUFACTURER_NAME As Int32 = 2
  Private Const PARAM_DEV_TYPE_ID_READ As Int32 = 0
  Private Const PARAM_DEV_TYPE_ID_EXPECTED As Int32 = 1
  Private Const PARAM_DEVICE_NAME As Int32 = 2

  ''' <summary>
  ''' Created on the first mismatch and then shared by both checks and all later calls, bound to the
  ''' a_env of that first call.
  ''' </summary>
  Private Shared m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator = Nothing

  ''' <summary>
  ''' Check current manufacturer id and raise warning if not ok
  ''' </summary>
  Public Shared Function CheckManufacturerID(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                       ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
    ' Only IntValue is compared. When the ids match, nothing is translated or shown and True is
    ' returned.
    If a_args(PARAM_MANUFACTURER_ID_EXPECTED).IntValue <> a_args(PARAM_MANUFACTURER_ID_READ).IntValue Then
      ' if the translator was already created once just reuse it
      If m_Translator Is Nothing Then
        m_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "PrFunc_Optiswirl4200", False)
      End If
      ' Runs every time so the message uses the current language even if it changed since the
      ' translator was created.
      m_Translator.RunTranslation(a_env.Language)

      ' Both checks use TXT_DeviceTypeCheck as the caption.
      a_env.ShowMessage(m_Translator.GetEntry("TXT_DeviceManufacturerIdCheck").Replace("[MANUFACTURER]", _
      a_args(PARAM_MANUFACTURER_NAME).Value), m_Translator.GetEntry("TXT_DeviceTypeCheck"), MessageBoxButtons.OK, _
      MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Check current device type id and raise warning if not ok
  ''' </summary>
  Public Shared Function CheckDeviceTypeID(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                       ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
    If a_args(PARAM_DEV_TYPE_ID_EXPECTED).IntValue <> a_args(PARAM_DEV_TYPE_ID_READ).IntValue Then
      ' if the translator was already created once just reuse it
      If m_Translator Is Nothing Then
        m_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "PrFunc_Optiswirl4200", False)
      End If
      m_Translator.RunTranslation(a_env.Language)

      a_env.ShowMessage(m_Translator.GetEntry("TXT_DeviceTypeIdCheck").Replace("[DEVICE_NAME]", _
      a_args(PARAM_DEVICE_NAME).Value), m_Translator.GetEntry("TXT_DeviceTypeCheck"), MessageBoxButtons.OK, _
      MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
      Return False
    End If
    Return True
  End Function

End Class
End Namespace
