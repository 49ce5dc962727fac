/*
 * Builds four shared parameter groups once, each from a translated title and a fixed set of page
 * view models created through Application.Create. The groups are exposed as static properties with
 * private setters, so the instances built here are the ones every caller sees.
 */
using item.FenriVo.Translation;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.IO;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Interop;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Safety;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas
{
    public static class ParameterGroups
    {
        public static FunctionalGroup SafetyParameters { get; private set; }
        public static FunctionalGroup DeviceParameters { get; private set; }
        public static FunctionalGroup InOutParameters { get; private set; }
        public static FunctionalGroup CommunicationParameters { get; private set; }

        /// <summary>
        /// C# runs this once, before the first access to any of the static properties; an exception
        /// while creating any page surfaces as a TypeInitializationException. Pages are passed in
        /// the order listed.
        /// </summary>
        static ParameterGroups()
        {
            SafetyParameters = new FunctionalGroup(
                new TranslatedString("Title_Security"),
                Application.Create<ParameterPages.Safety.SafetyParameters>(), Application.Create<ParameterPages.Safety.SafetyModule>(), 
                Application.Create<ParameterPages.Safety.SafetyMonitoring>(), Application.Create<ParameterPages.Safety.ErrorManagement>());

            DeviceParameters = new FunctionalGroup(new TranslatedString("Title_DeviceParameter"),
                Application.Create<RegulatorUnlock>(), Application.Create<MotorBrake>(), Application.Create<ParameterPages.Motor.Regulator>(),
                Application.Create<ParameterPages.Motor.Platform>(), Application.Create<BrakingResistance>(), Application.Create<AngleTransmitter>(),
                Application.Create<PowerFactorControl>(), Application.Create<ParameterPages.Motor.CommandLine>());

            InOutParameters = new FunctionalGroup(new TranslatedString("Title_IOConfiguration"),
                Application.Create<DigitalInput>(), Application.Create<DigitalOutput>(), Application.Create<AnalogInput>(), Application.Create<AnalogOutput>());

            CommunicationParameters = new FunctionalGroup(new TranslatedString("Title_Communication"),
                Application.Create<Ethernet>(), Application.Create<CANOpen>(), Application.Create<Profibus>());
        }
    }
}
