/*
 * Runs ServiceInterface against an in-process ControllerCore, checking that model wrappers read
 * values from it, that edits are written back, and that dependent ranges follow controller values.
 * xUnit builds a new class instance for each test, so each test gets its own controller and values
 * written in one test do not reach another. Asynchronous operations are waited on, so the asserts
 * see finished writes and loads.
 */
using item.ControllerCore;
using item.FenriVo.Interop;
using item.FenriVo.Interop.DataWrapper;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Services;
using Xunit;

namespace itemFenriVo.Tests
{
    public class ServiceInterfaceTests
    {
        private readonly ControllerCore _controller = new ControllerCore();

        [Fact]
        public void ConnectAppliesRangesAndADependencyChangeRecomputesThem()
        {
            // Pulses per unit is written before Connect, so the trigger-point limits computed on
            // connect already use 2.
            _controller.WriteComObject(ComObjectType.CompareDigitalOutputPulsesPerUnit, 2.0);
            var service = new ServiceInterface(_controller);
            service.Connect(ComDeviceType.USB, true);

            var trigger = service.GetDoubleWrapper(ComObjectType.CompareDigitalOutputTriggerPoints1);
            Assert.Equal(0.006, trigger.Minimum.Value, 6);
            Assert.Equal(4242640.68, trigger.Maximum.Value, 2);

            // A write through the service recomputes the dependent range: the maximum halves, from
            // 4242640.68 to 2121320.34, as pulses per unit go from 2 to 1.
            service.WriteComObject(ComObjectType.CompareDigitalOutputPulsesPerUnit, 1.0);
            Assert.Equal(2121320.34, trigger.Maximum.Value, 2);
        }

        [Fact]
        public void MotorConfigurationIsWrittenReadBackAndUserEditsAreSent()
        {
            var service = new ServiceInterface(_controller);
            // Wait lets the asynchronous write finish before the configuration is read back.
            service.SetMotorConfiguration(1, 6, true).Wait();

            var configuration = service.GetMotorConfiguration();
            Assert.Equal(6, configuration.TransmissionPosition.Value);
            Assert.True(configuration.IsDirectionInverted.Value);
            // Values read back from the controller are not edits, so HasChanged starts false.
            Assert.False(configuration.AxisApplicationType.HasChanged);

            configuration.AxisApplicationType.Value = 2;
            Assert.True(configuration.AxisApplicationType.HasChanged);
            // WriteChanges sends the pending edit to the controller and then clears the change
            // flag.
            service.WriteChanges();
            Assert.Equal(2, _controller.GetComObjectValue<int>(ComObjectType.AxisApplicationType));
            Assert.False(configuration.AxisApplicationType.HasChanged);
        }

        [Fact]
        public void ArrayWrapperWritesEachChangedIndexThroughTheIndexObject()
        {
            // The first wrapper selects the element and the second carries its value; the readback
            // selects index 1 through HallJerkTime and reads HallJerkScale.
            var array = new DoubleArrayWrapper(new UIntWrapper(ComObjectType.HallJerkTime), new DoubleWrapper(ComObjectType.HallJerkScale), 0, 1);
            array.Values[1] = 2.5;
            Assert.True(array.HasChanged);

            ((IDataWrapper)array).WriteChanges(_controller);

            Assert.Equal(2.5, _controller.GetComObjectValue(ComObjectType.HallJerkTime, 1, ComObjectType.HallJerkScale).GetValue<double>());
            // After the write the pending change list is empty and the array no longer counts as
            // changed.
            Assert.Empty(array.Changes);
            Assert.False(array.HasChanged);
        }

        [Fact]
        public void LongWrapperTakesTheLowWordUnsigned()
        {
            var high = new IntData();
            var low = new IntData();
            // The result is high times 2^32 plus low read unsigned: 1 × 4294967296 + 4294967295 =
            // 8589934591, since -1 as unsigned 32 bits is 4294967295.
            var value = new LongWrapper(high, low);
            high.Value = 1;
            low.Value = -1;
            Assert.Equal(8589934591L, value.Value);
        }

        [Fact]
        public void ReferenceMethodMapsToKeyDirectionAndZeroPulse()
        {
            // DirPlusEndswitchZphase gives the end-switch key, a positive direction and a zero
            // pulse; DirMinusLimitService gives neither flag.
            Assert.Equal("Text_EndSwitch", ReferenceMethod.DirPlusEndswitchZphase.GetTranslationKey());
            Assert.True(ReferenceMethod.DirPlusEndswitchZphase.IsPositive());
            Assert.True(ReferenceMethod.DirPlusEndswitchZphase.IsZeroPulse());
            Assert.Equal("Text_NoDrive", ReferenceMethod.ZeroPulse.GetTranslationKey());
            Assert.False(ReferenceMethod.DirMinusLimitService.IsPositive());
            Assert.False(ReferenceMethod.DirMinusLimitService.IsZeroPulse());
        }

        [Fact]
        public void ConnectLoadsTheControllerAndEnablingSetsStatusBit12()
        {
            var service = new ServiceInterface(_controller);
            var loaded = false;
            // The handler is attached before Connect, so a DataLoaded raised during connect or
            // load is not missed.
            service.DataLoaded += () => loaded = true;
            service.Connect(ComDeviceType.USB, true);
            service.LoadFromController().Wait();

            var status = service.GetStatusModel();
            Assert.True(loaded);
            Assert.Equal(1, status.ConnectionStatus.Value);
            Assert.True(status.HasValidData.Value);
            Assert.NotNull(status.ProductData.Controller);
            // The status model and the drive prerequisites share one StatusWord instance, so a
            // change is seen through both.
            Assert.Same(status.StatusWord, service.GetDrivePrerequisites().StatusWord);

            // Enabling sets bit 12 of the status word and disabling clears it again.
            service.EnableController().Wait();
            Assert.True(status.StatusWord.Values[12]);
            service.DisableController().Wait();
            Assert.False(status.StatusWord.Values[12]);
        }

        [Fact]
        public void SettingsSavedToAFileAreReadBackAsChanges()
        {
            // GetTempFileName creates an empty file, deleted once it has been read back.
            var file = System.IO.Path.GetTempFileName();
            var service = new ServiceInterface(_controller);
            var model = service.GetSafetyMonitoring();
            var errors = service.GetErrorManagement();
            model.WarnTemperature.Value = 65.5;
            errors.ImportantErrors.Values[3] = 5;
            service.SaveToFile(file).Wait();

            // Both values are overwritten before loading, so the asserts can tell the file's
            // values from those in memory.
            model.WarnTemperature.Value = 1;
            errors.ImportantErrors.Values[3] = 1;
            service.OpenFromFile(file).Wait();
            System.IO.File.Delete(file);

            Assert.Equal(65.5, model.WarnTemperature.Value);
            Assert.True(model.WarnTemperature.HasChanged);
            // A value loaded from a file counts as an edit, both in HasChanged and in the array's
            // Changes.
            Assert.Equal(5, errors.ImportantErrors.Changes[3]);
        }

        [Fact]
        public void ParameterPageEditsOfEachKindReachTheControllerOnSave()
        {
            // An array element is seeded by writing index 2 through ArrayIndex together with the
            // ImportantErrors value 11.
            _controller.WriteComObject(ComObjectType.ArrayIndex, 2, ComObjectType.ImportantErrors, 11);
            var service = new ServiceInterface(_controller);
            service.Connect(ComDeviceType.USB, true);
            var analogInput = service.GetAnalogInput();
            service.GetProfibus();
            var canOpen = service.GetCANOpen();
            var errors = service.GetErrorManagement();
            Assert.Equal(11, errors.ImportantErrors.Values[2]);
            _controller.WriteComObject(ComObjectType.ArrayIndex, 2, ComObjectType.ImportantErrors, 12);
            // RefreshValues rereads the controller, so the same element now shows 12.
            service.RefreshValues();
            Assert.Equal(12, errors.ImportantErrors.Values[2]);

            analogInput.TorqueScaleIn0.Value = 2.5;
            canOpen.InputGear.Value = 3;
            errors.ImportantErrors.Values[1] = 7;
            // One save writes a double, a uint and an array element from three different pages.
            service.SaveToController().Wait();

            Assert.Equal(2.5, _controller.GetComObjectValue<double>(ComObjectType.TorqueScaleIn0));
            Assert.False(analogInput.TorqueScaleIn0.HasChanged);
            Assert.Equal(3u, _controller.GetComObjectValue<uint>(ComObjectType.InputGear));
            Assert.Equal(7, _controller.GetComObjectValue(ComObjectType.ArrayIndex, 1, ComObjectType.ImportantErrors).GetValue<int>());
        }

    }
}
