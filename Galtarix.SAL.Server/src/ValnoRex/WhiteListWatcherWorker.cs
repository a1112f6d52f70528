/*
 * Watches one license file for changes and reloads the named-user white list whenever it changes.
 * The folder comes from an app setting, or else from a subfolder of the common application data
 * folder, and is created if needed. Created, changed, deleted and renamed events all go to the
 * same handler. Separately, each timed pass of the worker cleans named-user licenses. The
 * constructor starts the worker after the watcher is live.
 */
using Galtarix.SAL.Common;
using Galtarix.SAL.SALicImpLib;
using System;
using System.Configuration;
using System.IO;
using System.Threading;
namespace ValnoRex
{
   internal class WhiteListWatcherWorker : SABackgroundWorker
   {
      internal WhiteListWatcherWorker(ILicInterfaceImp oImp, TimeSpan oDelayTime) : base(oDelayTime, ThreadPriority.Normal)
      {
         this.licenseImp = oImp;
         string text = ConfigurationManager.AppSettings[StringDecoder.Decode("ᒻᓎᓙᓘᓛᓝᓜᒹᓊᓝᓑ")];
         if (string.IsNullOrEmpty(text))
         {
            text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringDecoder.Decode("ᒴᓘᓏᓊᓡᓅᒵᓒᓌᓎᓗᓜᓒᓗᓐ"));
         }
         Directory.CreateDirectory(text);
         fileWatcher = new FileSystemWatcher(text, StringDecoder.Decode("ᒷᓊᓖᓎᓍᒾᓜᓎᓛᓜᒵᓒᓜᓝᒗᓝᓡᓝ"));
         // Only changes to the file's name and its last-write time raise events.
         fileWatcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.LastWrite;
         fileWatcher.Changed += new FileSystemEventHandler(this.OnLicenseFileChanged);
         fileWatcher.Created += new FileSystemEventHandler(this.OnLicenseFileChanged);
         fileWatcher.Deleted += new FileSystemEventHandler(this.OnLicenseFileChanged);
         // RenamedEventArgs derives from FileSystemEventArgs, so the same handler fits
         // RenamedEventHandler.
         fileWatcher.Renamed += new RenamedEventHandler(this.OnLicenseFileChanged);
         fileWatcher.EnableRaisingEvents = true;
         base.OnStart();
      }

      protected override void HandleException(Exception oException)
      {
      }

      protected override string GetBackgroundThreadName()
      {
         return StringDecoder.Decode("ᒼᒪᒵᓒᓌᒾᓜᓎᓛᒶᓊᓗᓊᓐᓎᓖᓎᓗᓝ");
      }

      protected override bool DoWork()
      {
         this.licenseImp.NamedUserLicClean();
         return false;
      }

      /// <summary>
      /// Runs on the watcher's thread for every matching event. One save can raise several events,
      /// and each of them causes a refresh.
      /// </summary>
      protected void OnLicenseFileChanged(object sender, FileSystemEventArgs e)
      {
         Thread.Sleep(1);
         this.licenseImp.RefreshNamedUserWhiteList();
      }

      private ILicInterfaceImp licenseImp;

      /// <summary>
      /// Static, so creating a second worker replaces the watcher kept here, while the handler on
      /// the first watcher stays attached.
      /// </summary>
      protected internal static FileSystemWatcher fileWatcher;
   }
}
