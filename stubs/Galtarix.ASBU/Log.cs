// Stand-in for the capture product's shared base utilities (ASBU): the capture error log, a text file in
// the local folder's Logs folder.
using System;
using System.IO;
using Galtarix.ASBU.Configuration;

namespace Galtarix.ASBU.Log
{
    public class CaptureLog
    {
        public void LogError(string strSource, int nLine, int nError1, int nError2, int nError3, int nError4,
                             string strMessage, string strDetail1, string strDetail2)
        {
            string strFolder = Path.Combine(AscentInfo.LocalPath, "Logs");
            Directory.CreateDirectory(strFolder);
            File.AppendAllText(Path.Combine(strFolder, "CaptureLog.txt"), string.Join("\t", DateTime.Now.ToString("s"), strSource, nLine,
                nError1, nError2, nError3, nError4, strMessage, strDetail1, strDetail2) + Environment.NewLine);
        }
    }
}
