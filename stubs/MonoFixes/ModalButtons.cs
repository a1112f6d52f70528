// Work-around for a defect of Mono's Windows Forms (not part of the product): a button with a DialogResult sets
// it on its modal form before the button's Click handlers run. .NET closes the form only after the click, so a
// handler that sets DialogResult back to None keeps the dialog open (a page that fails validation); Mono closes
// it at once. Apply() patches Mono's Button.OnClick and Form.DialogResult with Harmony so that, during a
// button's click, the DialogResult its form gets is only recorded, and the form closes after the click if it
// is then still set.
using System;
using System.Reflection;
using System.Windows.Forms;
using HarmonyLib;

namespace MonoFixes
{
    public static class ModalButtons
    {
        private static readonly FieldInfo sm_oDialogResult = typeof(Form).GetField("dialog_result", BindingFlags.Instance | BindingFlags.NonPublic);
        [ThreadStatic]
        private static Form sm_oClickedForm;
        private static bool sm_bApplied;

        public static void Apply()
        {
            lock (typeof(ModalButtons))
            {
                if (sm_bApplied || sm_oDialogResult == null)
                {
                    return;
                }
                Harmony oHarmony = new Harmony("MonoFixes.ModalButtons");
                oHarmony.Patch(typeof(Button).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic),
                    new HarmonyMethod(typeof(ModalButtons).GetMethod("ClickStarts", BindingFlags.Static | BindingFlags.NonPublic)),
                    new HarmonyMethod(typeof(ModalButtons).GetMethod("ClickEnds", BindingFlags.Static | BindingFlags.NonPublic)));
                oHarmony.Patch(typeof(Form).GetProperty("DialogResult").GetSetMethod(),
                    new HarmonyMethod(typeof(ModalButtons).GetMethod("SettingDialogResult", BindingFlags.Static | BindingFlags.NonPublic)));
                sm_bApplied = true;
            }
        }

        private static void ClickStarts(Button __instance, out Form __state)
        {
            __state = sm_oClickedForm;
            Form oForm = __instance.FindForm();
            sm_oClickedForm = oForm != null && oForm.Modal ? oForm : null;
        }

        private static void ClickEnds(Form __state)
        {
            Form oForm = sm_oClickedForm;
            sm_oClickedForm = __state;
            if (oForm != null && oForm.DialogResult != DialogResult.None)
            {
                oForm.DialogResult = oForm.DialogResult;
            }
        }

        private static bool SettingDialogResult(Form __instance, DialogResult value)
        {
            if (__instance != sm_oClickedForm)
            {
                return true;
            }
            sm_oDialogResult.SetValue(__instance, value);
            return false;
        }
    }
}
