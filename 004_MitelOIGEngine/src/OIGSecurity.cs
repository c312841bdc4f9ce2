/*
 * Holds the PEM certificate and RSA private key used by the advanced login. GetSession sends the
 * certificate with loginEx and calls signData on the authentication data the OIG returns.
 */
using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;

namespace MitelOIGEngine
{
    class OIGSecurity
    {

        /// <summary>
        /// Sent as the certificate field of loginEx when the advanced handler is used.
        /// </summary>
        private string pemCert = "-----BEGIN CERTIFICATE-----\n" +
            "YOUR_PEM_CERTIFICATE_BASE64\n" +
            "-----END CERTIFICATE-----\n";

        /// <summary>
        /// Loaded into a new RSA provider by each signData call; its private part produces the
        /// signature.
        /// </summary>
        private string xmlPrivateKey = "<RSAKeyValue>YOUR_RSA_PRIVATE_KEY_XML</RSAKeyValue>";

        public OIGSecurity()
        {
        }

        public string getPEMCertificate()
        {
            return pemCert;
        }

        /// <summary>
        /// Signs the text's ASCII bytes through an MD5 hash with RSA PKCS#1 v1.5 and returns the
        /// signature as bracketed, comma-separated signed byte values.
        /// </summary>
        public string signData(string dataToSign)
        {
            try
            {
                
                // ASCII encoding turns any character above 127 into '?' before hashing.
                ASCIIEncoding ByteConverter = new ASCIIEncoding();

                byte[] dataBytes = ByteConverter.GetBytes(dataToSign);
                
                RSACryptoServiceProvider rsaCsp = new RSACryptoServiceProvider();
                MD5CryptoServiceProvider md5 = new MD5CryptoServiceProvider();
                rsaCsp.KeySize = 2048;

                //Calculate MD5 hash for this data.
                byte[] AuthenticationDataMD5 = md5.ComputeHash(dataBytes);

                rsaCsp.FromXmlString(xmlPrivateKey);

                //Creating the formatter for the signature
                RSAPKCS1SignatureFormatter rsaFormatter = new RSAPKCS1SignatureFormatter();

                //Passing in the RSA provider for the key source
                rsaFormatter.SetKey(rsaCsp);

                //Passing in the hash algorithm used to create the hash
                rsaFormatter.SetHashAlgorithm("MD5");

                //Finally, create the signature from the hashed value
                byte[] signature = rsaFormatter.CreateSignature(AuthenticationDataMD5);


                String sigtemp = "[";
                for (int i = 0; i < signature.Length; i++)
                {
                    // Casting to sbyte maps 128–255 to negative values, so the bytes 0x01, 0xFF
                    // give "[1,-1]".
                    sbyte test = (sbyte)signature[i];

                    sigtemp = sigtemp + test;
                    if (i < signature.Length - 1)
                    {
                        sigtemp = sigtemp + ",";
                    }
                }
                sigtemp = sigtemp + "]";

                return sigtemp;
            }
            catch (CryptographicException ex)
            {
                throw ex;
            }
        }
    }
}
