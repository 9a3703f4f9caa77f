using System;

namespace Basler.Communication
{
    // IMPORTANT: these flags MUST be consistent with the ones defined in XML and C++ levels
    [Flags]
    public enum SecurityState
    {
        /// <summary>
        /// if no security
        /// </summary>
        Secure = 0x00000000,

        /// <summary>
        /// Server name mismatch
        /// </summary>
        NameMismatch = 0x0002,

        /// <summary>
        /// No certificate received
        /// </summary>
        NoCertificate = 0x0001,

        /// <summary>
        /// Cannot chain to trusted root certificat
        /// </summary>
        ChainValidationFailed = 0x0004,

        /// <summary>
        /// Certificate expired
        /// </summary>
        CertifcateExpired = 0x0008,

        /// <summary>
        /// Invalid signature
        /// </summary>
        InvalidSignature = 0x0010,

        /// <summary>
        /// No revocation data could be located
        /// </summary>
        RevocationOffline = 0x0020,

        /// <summary>
        /// Certfiicate revoked
        /// </summary>
        Revoked = 0x0040,

        /// <summary>
        /// Not trusted root certificate
        /// </summary>
        UntrustedRoot = 0x0080,

        /// <summary>
        /// Device does not support authentication
        /// </summary>
        NotSupported = 0x0081
    }
}
