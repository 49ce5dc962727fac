// Stands in for item.ControllerCore.ReferenceMethod: the controller's homing methods.
namespace item.ControllerCore
{
    public enum ReferenceMethod
    {
        NoDrive = 0,
        DirMinusLimitService,
        DirMinusLimitZphase,
        DirPlusLimitService,
        DirPlusLimitZphase,
        DirMinusEndswitchService,
        DirMinusEndswitchZphase,
        DirPlusEndswitchService,
        DirPlusEndswitchZphase,
        DirMinusReferenceService,
        DirMinusReferenceZphase,
        DirPlusReferenceService,
        DirPlusReferenceZphase,
        ZeroPulse,
        ZeroPulseInverted,
        ZeroPulseNegative,
        ZeroPulseInvertedNegative,
        LimitSwitchRef,
        LimitSwitchRefInverted,
        LimitSwitchRefNegative,
        LimitSwitchRefInvertedNegative,
        // The same methods under the names of the drive configuration.
        AfterClosedLoop = NoDrive,
        NegativeLimitStop = DirMinusLimitService,
        ZeroPulseNegativeLimitStop = DirMinusLimitZphase,
        PositiveLimitStop = DirPlusLimitService,
        ZeroPulsePositiveLimitStop = DirPlusLimitZphase,
        NegativeEndSwitch = DirMinusEndswitchService,
        ZeroPulseNegativeEndSwitch = DirMinusEndswitchZphase,
        PositiveEndSwitch = DirPlusEndswitchService,
        ZeroPulsePositiveEndSwitch = DirPlusEndswitchZphase,
        NegativeSwitchRising = DirMinusReferenceService,
        NegativeSwitchFalling = DirMinusReferenceZphase,
        PositiveSwitchRising = DirPlusReferenceService,
        PositiveSwitchFalling = DirPlusReferenceZphase,
    }
}
