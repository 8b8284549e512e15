Imports DtmMainLib

' P20-P27: the device functions' presets, checks, validations and range conversion, run through the frame's DTM.
Public Class PrFuncTests
    Inherits FrameTestBase
    Implements IDisposable

    ''' <summary>Messages the functions showed: text and caption.</summary>
    Private ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' Sets the message hook before the DTM starts, so messages shown during start-up are caught as
    ''' well. Each message is kept as "text|caption" and answered with OK, so no box opens. xUnit
    ''' makes a new instance for each test, so Messages starts empty in every test.
    ''' </summary>
    Public Sub New()
        CAppEnvironment.MessageHook = Function(text, caption, buttons)
                                          Messages.Add(text & "|" & caption)
                                          Return DialogResult.OK
                                      End Function
        StartDtm()
    End Sub

    ''' <summary>
    ''' The hook is reached through the class, not this instance, so it is cleared here. Otherwise a
    ''' later test would keep adding to this instance's list.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CAppEnvironment.MessageHook = Nothing
    End Sub

    ''' <summary>
    ''' Applies each "Name=value" setting to the frame in the given order, then runs the function.
    ''' The result comes back untyped, so tests compare it with True, False, a String or Nothing.
    ''' </summary>
    Private Function Run(id As String, ParamArray settings() As String) As Object
        For Each s In settings
            Frame.SetValue(s)
        Next
        Dim args As IFunctionArgument() = Nothing
        Return RunFunction(id, args)
    End Function

    ''' <summary>
    ''' Reads a parameter back from the DTM, where the tests check the value or flags the function
    ''' left behind.
    ''' </summary>
    Private Function Param(name As String) As CFunctionArgument
        Return Frame.Dtm.GetParameter(name)
    End Function

    ' P20
    <Theory>
    <InlineData("InitializeWizardLiquids", "FluidType", "0", "MediumType", "23")>
    <InlineData("InitializeWizardSaturatedSteam", "FluidType", "1", "MediumType", "21")>
    <InlineData("InitializeWizardSuperheatedSteam", "FluidType", "1", "MediumType", "22")>
    <InlineData("InitializeWizardHeatMeasurement", "FluidType", "1", "MediumType", "21")>
    <InlineData("InitializeWizardGasFluidMedium", "FluidType", "2", "MediumType", "19")>
    <InlineData("InitializeWizardFADFluidMedium", "FluidType", "2", "MediumType", "19")>
    <InlineData("InitializeWizardGasTempSources", "TemperatureSource1", "0", "TemperatureSource2", "4")>
    <InlineData("InitializeWizardFADTempSources", "TemperatureSource1", "0", "TemperatureSource2", "4")>
    Public Sub PresetPutsFluidAndMediumIntoTheDtm(id As String, name1 As String, value1 As String, name2 As String, value2 As String)
        ' Both parameters are first set to 9, which none of the cases expects, so matching values
        ' afterwards show that the preset wrote them. For example, InitializeWizardLiquids must
        ' leave FluidType at "0" and MediumType at "23".
        Assert.Equal(True, Run(id, name1 & "=9", name2 & "=9"))
        Assert.Equal(value1, Param(name1).Value)
        Assert.Equal(value2, Param(name2).Value)
    End Sub

    ' P21
    <Fact>
    Public Sub RevisionWithinTheBoundsPassesSilently()
        ' The revision text carries a date after two spaces; with it the check still passes and
        ' shows no message.
        Assert.Equal(True, Run("CheckElectronicRevision", "ElectronicRevision=2.1.3  2014-03-20"))
        Assert.Empty(Messages)
    End Sub

    ' P22
    <Fact>
    Public Sub PostWriteTriggerCountsUpAndWrapsAt100()
        ' Each post-write run raises the counter by one, so 41 becomes 42. From 99 the next value
        ' is 1, not 100 or 0.
        Run("TriggerNE107_AsPostWrite", "NE107_Trigger=41")
        Assert.Equal("42", Param("NE107_Trigger").Value)
        Run("TriggerNE107_AsPostWrite", "NE107_Trigger=99")
        Assert.Equal("1", Param("NE107_Trigger").Value)
    End Sub

    ' P23
    <Fact>
    Public Sub CopyParameterValuesCopiesEachPairIntoTheDtm()
        ' LongTag is emptied first so the copy from Tag is visible. The multi variant copies two
        ' pairs in one run: Tag to LongTag and Descriptor to Message.
        Assert.Equal(True, Run("CopyParameterValue", "Tag=FT-7", "LongTag="))
        Assert.Equal("FT-7", Param("LongTag").Value)
        Assert.Equal(True, Run("CopyParameterValueMulti", "Tag=FT-8", "Descriptor=Line 2"))
        Assert.Equal("FT-8", Param("LongTag").Value)
        Assert.Equal("Line 2", Param("Message").Value)
    End Sub

    ' P24
    <Fact>
    Public Sub ParameterValidationSetsTheFlagsOfTheDtmParameters()
        ' At user level 2 with fluid type 0, DensityFixed gets exactly Selectable Or Writeable and
        ' no other flag. SensorCalibrationFactor is marked Invisible at this level.
        Assert.Equal(True, Run("ParameterValidation", "UserLevel=2", "FluidType=0"))
        Assert.Equal(TParameterFlags.Selectable Or TParameterFlags.Writeable, Param("DensityFixed").ParameterFlags)
        Assert.True(Param("SensorCalibrationFactor").ParameterFlags.HasFlag(TParameterFlags.Invisible))
    End Sub

    ' P25
    <Fact>
    Public Sub ComboboxValidationOffersTheMediaOfTheFluid()
        ' The offered media come back as comma-separated text. "21,22" for fluid type 1 matches
        ' the media the steam presets of P20 write.
        Assert.Equal("21,22", Run("ComboboxValidation", "UserLevel=2", "FluidType=1"))
        Assert.Equal(TParameterFlags.Selectable Or TParameterFlags.Writeable, Param("MediumType").ParameterFlags)
    End Sub

    ' P26
    <Fact>
    Public Sub MatchingIdsPassSilently()
        ' No settings are changed here, so the IDs the frame holds match and neither check shows a
        ' message.
        Assert.Equal(True, Run("CheckManufacturerID"))
        Assert.Equal(True, Run("CheckDeviceTypeID"))
        Assert.Empty(Messages)
    End Sub

    ' P27
    <Fact>
    Public Sub RangeConversionGivesTheRangeInTheWorkUnit()
        ' The range comes back as "lower..upper" text.
        Assert.Equal("0..1800", Run("DoRangeConversion"))
    End Sub

    ' Access levels: SERVICE and above need that user level (level 2 hides it, see P24).
    <Fact>
    Public Sub ServiceParameterShowsAtTheServiceLevel()
        ' The same validation as P24, but at user level 3 the service parameter loses Invisible
        ' and becomes Selectable.
        Run("ParameterValidation", "UserLevel=3", "FluidType=0")
        Dim flags = Param("SensorCalibrationFactor").ParameterFlags
        Assert.False(flags.HasFlag(TParameterFlags.Invisible))
        Assert.True(flags.HasFlag(TParameterFlags.Selectable))
    End Sub

    ' Dependencies: a parameter depending on the fluid is writeable only for the fluids listed.
    <Fact>
    Public Sub DependencyOnTheSelectorDecidesWriteability()
        ' With fluid type 2, DensityFixed ends with no flag at all, so it is neither selectable
        ' nor writeable.
        Run("ParameterValidation", "UserLevel=2", "FluidType=2")
        Assert.Equal(TParameterFlags.None, Param("DensityFixed").ParameterFlags)
    End Sub

    ''' <summary>
    ''' Fluid type 3 offers no media, so the result is "" and MediumType gets no flag. Fluid type 2
    ''' is then run without resetting UserLevel and offers "19". Last, the arguments are built by
    ''' hand so one can be changed before the run.
    ''' </summary>
    <Fact>
    Public Sub ComboboxWithoutOfferedValuesOrAccessIsLockedAndHidden()
        Assert.Equal("", Run("ComboboxValidation", "UserLevel=2", "FluidType=3"))
        Assert.Equal(TParameterFlags.None, Param("MediumType").ParameterFlags)
        Assert.Equal("19", Run("ComboboxValidation", "FluidType=2"))
        Dim args = Frame.Dtm.BuildArguments("ComboboxValidation")
        ' FindIndex gives -1 when no argument holds exactly "ACCESS_LEVEL;EXPERT", and the
        ' indexing then throws, which fails the test.
        args(Array.FindIndex(args, Function(a) a.Value = "ACCESS_LEVEL;EXPERT")).Value = "ACCESS_LEVEL;SERVICE"
        Assert.Equal("19", Frame.Dtm.RunFunction("ComboboxValidation", args, Frame.Dtm.CreateEnvironment()))
        ' The hand-built array is run directly, so the flags are read from its argument at index 4
        ' rather than from the DTM. With SERVICE access the medium is still offered, but the
        ' argument is Invisible and Writeable without Selectable.
        Assert.Equal(TParameterFlags.Invisible Or TParameterFlags.Writeable, args(4).ParameterFlags)
    End Sub

    ' Revision bounds: below the minimum refuses, above the maximum warns; the warning comes once per flag.
    <Theory>
    <InlineData("1.9.9", False, "ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_EARLIER|ELECTRONIC_REVISION_INVALID_VERSION")>
    <InlineData("4.0.0  2020-01-01", True, "ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_NEWER|ELECTRONIC_REVISION_INVALID_VERSION")>
    <InlineData("2.1", False, "ELECTRONIC_REVISION_INVALID_DEVICE_REVISION|ELECTRONIC_REVISION_INVALID_VERSION")>
    Public Sub RevisionOutsideTheBoundsWarnsOnce(revision As String, valid As Boolean, message As String)
        ' ElectronicRevisionWarned is reset to 0 so the warning can appear. "1.9.9" is refused
        ' with USE_EARLIER, "4.0.0" passes with USE_NEWER, and the two-part "2.1" is refused with
        ' the plain message. The caption is INVALID_VERSION in every case.
        Assert.Equal(valid, Run("CheckElectronicRevision", "ElectronicRevision=" & revision, "ElectronicRevisionWarned=0"))
        Assert.Equal({message}, Messages)
        Messages.Clear()
        ' A second run with no new settings, so the warned flag left by the first run stays in
        ' place.
        Run("CheckElectronicRevision")
        ' "1.9.9" and "4.0.0  2020-01-01" each split into three parts, since the date holds no
        ' dot, and must now stay silent. "2.1" splits into two parts, so nothing is asserted for
        ' it.
        If revision.Split("."c).Length >= 3 Then Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub RevisionWithoutMaximumAcceptsAnOlderDeviceAfterOneWarning()
        ' Only arguments 0 to 3 and 7 are passed, leaving out 4 to 6. With that shorter list,
        ' revision 1.0.0 is accepted after one USE_EARLIER message whose caption is empty.
        Frame.SetValue("ElectronicRevision=1.0.0")
        Dim all = Frame.Dtm.BuildArguments("CheckElectronicRevision")
        Dim args = {all(0), all(1), all(2), all(3), all(7)}
        Assert.Equal(True, Frame.Dtm.RunFunction("CheckElectronicRevision", args, Frame.Dtm.CreateEnvironment()))
        Assert.Equal({"ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_EARLIER|"}, Messages)
        ' all(7) sits at index 4 of the shortened list, and the function sets it to 1.
        Assert.Equal(1, args(4).IntValue)
    End Sub

    ' A wrong ID read from the device is refused with its message.
    <Theory>
    <InlineData("CheckManufacturerID", "ManufacturerID=0x11", "TXT_DeviceManufacturerIdCheck|TXT_DeviceTypeCheck")>
    <InlineData("CheckDeviceTypeID", "DeviceTypeID=0x20", "TXT_DeviceTypeIdCheck|TXT_DeviceTypeCheck")>
    Public Sub IdMismatchIsRefusedWithItsMessage(id As String, setting As String, message As String)
        ' A wrong ID makes the check return False and show exactly one message.
        Assert.Equal(False, Run(id, setting))
        Assert.Equal({message}, Messages)
    End Sub

    <Theory>
    <InlineData("UpperRange", "-273.15..240")>
    <InlineData("LowerRange", "-40..INF")>
    Public Sub RangeChoiceReplacesOneLimit(choice As String, expected As String)
        ' Both cases use the temperature variable with TemperatureUnit 32. UpperRange gives
        ' "-273.15..240", while LowerRange gives "-40..INF", so only one limit is replaced each
        ' time.
        Assert.Equal(expected, Run("DoRangeConversion", "RangeDeviceVariable=DDM_DV_Top1_Temperature1", "TemperatureUnit=32", "RangeChoice=" & choice))
    End Sub

    <Fact>
    Public Sub UnitOutsideItsGroupIsReportedAndGivesNothing()
        ' A unit set on the pressure variable that is not accepted there gives Nothing and exactly
        ' one message.
        Assert.Null(Run("DoRangeConversion", "RangeDeviceVariable=DDM_DV_Pop1_Pressure", "PressureUnit=32"))
        Assert.Single(Messages)
    End Sub
End Class
