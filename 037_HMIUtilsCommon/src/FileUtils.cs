/*
 * Two independent static helpers with no shared state: one removes every character the OS forbids
 * in file names, and the other adds an Allow rule granting the world SID full control on an
 * existing directory. Callers may use either one on its own and in any order.
 */
using System;
using System.IO;
using System.Security.AccessControl;
using System.Text.RegularExpressions;
using System.Security.Principal;

namespace HMI.Utils.Common
{
    public class FileUtils
    {
        public static string MakeValidFileName(string fileName)
        {
            string invalidChars = new string(Path.GetInvalidFileNameChars());
            // Regex.Escape stops characters such as backslash or bracket from acting as regex
            // syntax inside the character class; on Windows, "a:b?.txt" becomes "ab.txt".
            Regex containsABadCharacter = new Regex("[" + Regex.Escape(invalidChars) + "]");
            fileName = containsABadCharacter.Replace(fileName, "");
            return fileName;
        }

        public static void GrantEveryoneFullAccess(string fullPath)
        {
            if (string.IsNullOrEmpty(fullPath))
                return;
            // A path that names a file rather than a directory is left unchanged, and any
            // exception is swallowed, so the caller gets no sign of failure.
            try
            {
                if (Directory.Exists(fullPath))
                {
                    DirectorySecurity dSecurity = Directory.GetAccessControl(fullPath);
                    SecurityIdentifier everyone = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
                    // ObjectInherit plus ContainerInherit extends the rule to files and subfolders
                    // under the directory.
                    dSecurity.AddAccessRule(new FileSystemAccessRule(everyone, FileSystemRights.FullControl, InheritanceFlags.ObjectInherit | InheritanceFlags.ContainerInherit, PropagationFlags.None, AccessControlType.Allow));
                    Directory.SetAccessControl(fullPath, dSecurity);
                }
            }
            catch (System.Exception)
            {
            }
        }
    }

}
