/*
 * Produces an MD5 hash of a seed string read from the embedded string table and compares supplied
 * strings against it. The hash is recomputed on every call. Null or empty input never matches.
 */
using System;

namespace NetworkAddressing
{
    public class MachineFingerprint
    {
        public static string GetFingerprint()
        {
            return new Utilities.Md5Hasher().ComputeHash(GetFingerprintSeed());
        }

        public static bool MatchesFingerprint(string fingerprint)
        {
            return (!String.IsNullOrEmpty(fingerprint) && (GetFingerprint() == fingerprint));
        }

        public static string GetFingerprintSeed()
        {
            return ResourceStrings.ReadString(47);
        }
    }
}
