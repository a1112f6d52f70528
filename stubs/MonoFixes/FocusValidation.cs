// Work-around for a defect of Mono's Windows Forms (not part of the product): a form whose AutoValidate is Disable
// still validates the controls that lose the focus. .NET then validates only through ValidateChildren; Mono runs
// the Validating handlers on every focus change and, when one cancels, keeps the focus where it was and drops the
// click or tab change that moved it. Apply() patches Mono's ContainerControl.PerformValidation, which the focus
// change calls, with Harmony so that on such a form it validates nothing.
using System.Reflection;
using System.Windows.Forms;
using HarmonyLib;

namespace MonoFixes
{
    public static class FocusValidation
    {
        private static bool sm_bApplied;

        public static void Apply()
        {
            lock (typeof(FocusValidation))
            {
                MethodInfo oTarget = typeof(ContainerControl).GetMethod("PerformValidation", BindingFlags.Instance | BindingFlags.NonPublic);
                if (sm_bApplied || oTarget == null)
                {
                    return;
                }
                new Harmony("MonoFixes.FocusValidation").Patch(oTarget, new HarmonyMethod(typeof(FocusValidation).GetMethod("PerformingValidation", BindingFlags.Static | BindingFlags.NonPublic)));
                sm_bApplied = true;
            }
        }

        /// <summary>
        /// Harmony prefix: on a form whose AutoValidate is Disable no control is validated, so none fails (null).
        /// </summary>
        private static bool PerformingValidation(ContainerControl top_container, ref Control __result)
        {
            if (top_container.AutoValidate != AutoValidate.Disable)
            {
                return true;
            }
            __result = null;
            return false;
        }
    }
}
