/*
 * Encrypts and decrypts text with AES in ECB mode under a key tied to the current computer.
 * ENCODEB64 and DECODEB64 build a pass string from a fixed prefix, the machine name and the OS
 * major and minor version. Text encoded on one computer therefore needs the same machine name and
 * OS version to decode. The private AES_Encrypt and AES_Decrypt turn that pass into a key and do
 * the cipher work. On any exception they show an alert and return "ERR:" instead of throwing.
 */
using System;
using System.Text;
using System.Security.Cryptography;


namespace CU
{
    public class AESClass
    {
        //__________________________________________________ AES_Encrypt

        private String AES_Encrypt(String input, String pass)
        {
            RijndaelManaged AES = new RijndaelManaged();
            MD5CryptoServiceProvider Hash_AES = new MD5CryptoServiceProvider();

            try
            {
                // The 32-byte key comes from the 16-byte MD5 digest of the pass, copied in at
                // offset 0 and again at offset 15. AES_Decrypt must build it the same way or
                // nothing decodes. ASCII encoding turns any non-ASCII character in the pass into
                // '?' before hashing.
                byte[] hash = new byte[32];
                byte[] temp = Hash_AES.ComputeHash(ASCIIEncoding.ASCII.GetBytes(pass));
                Array.Copy(temp, 0, hash, 0, 16);
                Array.Copy(temp, 0, hash, 15, 16);
                AES.Key = hash;
                AES.Mode = CipherMode.ECB;

                ICryptoTransform Encryptor = AES.CreateEncryptor();
                byte[] Buffer = Encoding.UTF8.GetBytes(input);
                return Convert.ToBase64String(Encryptor.TransformFinalBlock(Buffer, 0, Buffer.Length));
            }
            catch (Exception ex)
            {
                G.U.ShowAlert("encrypt fout: " + ex.Message);
                return "ERR:";
            }

        }

        //__________________________________________________ AES_Decrypt

        private String AES_Decrypt(String input, String pass)
        {
            RijndaelManaged AES = new RijndaelManaged();
            MD5CryptoServiceProvider Hash_AES = new MD5CryptoServiceProvider();

            try
            {
                byte[] hash = new byte[32];
                byte[] temp = Hash_AES.ComputeHash(ASCIIEncoding.ASCII.GetBytes(pass));
                Array.Copy(temp, 0, hash, 0, 16);
                Array.Copy(temp, 0, hash, 15, 16);
                AES.Key = hash;
                AES.Mode = CipherMode.ECB;

                ICryptoTransform Decryptor = AES.CreateDecryptor();
                // Invalid Base64, or a padding failure during decryption, throws and ends in the
                // "ERR:" return.
                byte[] Buffer = Convert.FromBase64String(input);
                return Encoding.UTF8.GetString(Decryptor.TransformFinalBlock(Buffer, 0, Buffer.Length));
            }
            catch (Exception ex)
            {
                G.U.ShowAlert("encrypt fout: " + ex.Message);
                return "ERR:";
            }

        }

        //__________________________________________________ AES_Encrypt + BASE64

        public String ENCODEB64(String TIN)
        {

            String KEY = System.Environment.MachineName;
            System.Version SV = System.Environment.OSVersion.Version;

            KEY = "YOUR_SECRET_SALT" + KEY + SV.Major + SV.Minor;
            // The AES output is already Base64 and is Base64-encoded a second time below, so
            // DECODEB64 must remove the outer layer first. An "ERR:" result gets the same outer
            // encoding.
            KEY = AES_Encrypt(TIN,KEY);

            Byte[] b;
            b = Encoding.UTF8.GetBytes(KEY);
            KEY = Convert.ToBase64String(b);

            return KEY;

        }

        //__________________________________________________ BASE64 + AES_Decrypt

        public String DECODEB64(String TIN)
        {

            String KEY = System.Environment.MachineName;
            String O;
            System.Version SV = System.Environment.OSVersion.Version;

            KEY = "YOUR_SECRET_SALT" + KEY + SV.Major + SV.Minor;

            // This removes the outer layer added by ENCODEB64. Malformed input throws here,
            // outside any try, to the caller.
            Byte[] b2 = Convert.FromBase64String(TIN);
            O = Encoding.UTF8.GetString(b2);

            KEY = AES_Decrypt(O, KEY);

            return KEY;
        }//__________________________________________________ DECODEB64

    }// class AESClass
}
