/*
 * Holds two separate mechanisms: bcrypt hashing and checking of passwords, and a reversible text
 * encoding that stores each character as a three-digit number offset by CLE_ENCODAGE. EncodeChaine
 * and DecodeChaine are inverses for ASCII text, and the hash methods do not use them.
 */
using System;
using System.Text;


namespace TortaTix.Wpf.Helpers
{
    public static class EncryptHelper
    {

        public const int CLE_ENCODAGE = 500;

        private static string GetRandomSalt()
        {
            return BCrypt.Net.BCrypt.GenerateSalt();
        }

        public static string HashPassword(string password)
        {
            // A fresh salt on each call makes two hashes of the same password differ, so results
            // can only be checked through ValidatePassword and never by direct comparison.
            return BCrypt.Net.BCrypt.HashPassword(password, GetRandomSalt());
        }

        public static bool ValidatePassword(string password, string correctHash, string mdpMemorise = "", bool SaveMdp = false)
        {
            // When SaveMdp is set and mdpMemorise is non-empty, password is compared by plain
            // string equality with correctHash and bcrypt is skipped. mdpMemorise only selects
            // this branch.
            if (SaveMdp && !string.IsNullOrEmpty(mdpMemorise))
            {
                if(password == correctHash)
                {
                    return true;
                }
                return false;
            }

            return BCrypt.Net.BCrypt.Verify(password, correctHash, false, BCrypt.Net.HashType.SHA384);
        }



        /// <summary>
        /// Méthode pour l'encodage du mot de passe en base de données
        /// </summary>
        /// <param name="chaineAEncoder">Chaine à encoder</param>
        /// <returns></returns>
        public static string EncodeChaine(string chaineAEncoder)
        {
            StringBuilder l_chaineEncode = new StringBuilder();
            if (string.IsNullOrEmpty(chaineAEncoder))
            {
                return string.Empty;
            }
            if (string.IsNullOrEmpty(chaineAEncoder.Trim()))
            {
                return string.Empty;
            }

            for (int i = 0; i <= chaineAEncoder.Length - 1; ++i)
            {
                // Example: "Ab" gives 65+500=565 and 98+500=598, so the result is "565598". A
                // non-ASCII character first becomes '?' (63) and gives 563. Every code falls
                // between 500 and 627, so each takes three digits.
                l_chaineEncode.Append(Convert.ToString(Convert.ToInt32(Encoding.ASCII.GetBytes(chaineAEncoder.Substring(i, 1))[0]) + CLE_ENCODAGE));
            }
            return l_chaineEncode.ToString();
        }
        /// <summary>
        /// Méthode pour le decodage du mot de passe
        /// </summary>
        /// <param name="chaineADecoder"></param>
        /// <returns></returns>
        public static string DecodeChaine(string chaineADecoder)
        {
            int i, l;
            int j;
            StringBuilder l_chaineDecode = new StringBuilder();

            if (string.IsNullOrEmpty(chaineADecoder))
            {
                return string.Empty;
            }

            if (string.IsNullOrEmpty(chaineADecoder.Trim()))
            {
                return string.Empty;
            }

            // Each character was encoded as exactly three digits, so any other length is rejected.
            // A triple below 500, including text that Val reads as 0, empties the whole result.
            if (chaineADecoder.Length % 3 != 0)
            {
                return string.Empty;
            }
            l = chaineADecoder.Length - 1;
            for (i = 0; i <= l; i = i + 3)
            {
                j = Convert.ToInt32(Microsoft.VisualBasic.Conversion.Val(chaineADecoder.Substring(i, 3)));
                if (j >= CLE_ENCODAGE)
                {
                    l_chaineDecode.Append(Convert.ToString(Convert.ToChar(j - CLE_ENCODAGE)));
                }
                else
                {
                    return string.Empty;
                }
            }

            return l_chaineDecode.ToString();
        }

    }
}
