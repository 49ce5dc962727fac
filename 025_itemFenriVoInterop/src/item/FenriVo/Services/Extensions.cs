/*
 * Extension methods that classify a ReferenceMethod value along three independent axes: which stop
 * kind it uses (limit, end switch or reference switch), which direction it runs in, and whether it
 * is a Zphase variant. They keep no state, so they can be called in any order.
 */
using item.ControllerCore;
using System.Collections.Concurrent;
using System.Runtime.CompilerServices;

namespace item.FenriVo.Services
{
    public static class Extensions
    {
        /// <summary>
        /// リファレンス手法から翻訳キーを返します
        /// </summary>
        public static string GetTranslationKey(this ReferenceMethod method)
        {
            // All four limit variants share one key, covering both directions and both Service and
            // Zphase endings.
            if( method == ReferenceMethod.DirMinusLimitService ||
                method == ReferenceMethod.DirMinusLimitZphase ||
                method == ReferenceMethod.DirPlusLimitService ||
                method == ReferenceMethod.DirPlusLimitZphase
            )
            {
                return "Text_LimitStop";
            }
            else if( method == ReferenceMethod.DirMinusEndswitchService ||
                method == ReferenceMethod.DirMinusEndswitchZphase ||
                method == ReferenceMethod.DirPlusEndswitchService ||
                method == ReferenceMethod.DirPlusEndswitchZphase
            )
            {
                return "Text_EndSwitch";
            }
            else if( method == ReferenceMethod.DirMinusReferenceService ||
                method == ReferenceMethod.DirMinusReferenceZphase ||
                method == ReferenceMethod.DirPlusReferenceService ||
                method == ReferenceMethod.DirPlusReferenceZphase
            )
            {
                return "Text_ReferenceSwitch";
            }
            else
            {
                // Any value outside the twelve listed above lands here, including an integer cast
                // to ReferenceMethod that matches no listed member.
                return "Text_NoDrive";
            }
        }

        /// <summary>
        /// リファレンス手法が正方向かどうか返します
        /// </summary>
        public static bool IsPositive(this ReferenceMethod method)
        {
            // Only the six DirPlus values return true. A value that maps to "Text_NoDrive" is
            // therefore reported as not positive.
            return method == ReferenceMethod.DirPlusEndswitchZphase ||
                method == ReferenceMethod.DirPlusEndswitchService ||
                method == ReferenceMethod.DirPlusLimitZphase ||
                method == ReferenceMethod.DirPlusLimitService ||
                method == ReferenceMethod.DirPlusReferenceService ||
                method == ReferenceMethod.DirPlusReferenceZphase;
        }

        /// <summary>
        /// リファレンス手法が0パルスリトレースありかどうか返します
        /// </summary>
        public static bool IsZeroPulse(this ReferenceMethod method)
        {
            // True only for the six Zphase values, in either direction. For example,
            // DirMinusLimitZphase gives "Text_LimitStop", IsPositive false and IsZeroPulse true.
            return method == ReferenceMethod.DirPlusEndswitchZphase ||
                method == ReferenceMethod.DirMinusEndswitchZphase ||
                method == ReferenceMethod.DirPlusLimitZphase ||
                method == ReferenceMethod.DirMinusLimitZphase ||
                method == ReferenceMethod.DirPlusReferenceZphase ||
                method == ReferenceMethod.DirMinusReferenceZphase;
        }
    }
}
