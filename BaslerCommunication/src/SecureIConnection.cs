/*
 * Adds optional TLS on top of a connection's plain stream, with room for a second TLS session
 * nested inside the first. A subclass supplies the plain stream through UnsecureStream and holds
 * the current stream through ActiveStream. GoSecure wraps whatever ActiveStream is in an SslStream
 * and makes that the new ActiveStream, so later traffic is encrypted. SetupSecondSecure, called
 * while already secure, lets the next GoSecure wrap the first TLS stream again as SecureStream2.
 * RemoveSecure falls back to the plain stream, and Close tears the layers down from the outermost
 * inward.
 */
using System;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using System.Security;
using System.Security.Cryptography;
using System.Net.Security;
using System.IO;

namespace Basler.Communication
{
    abstract class SecureIConnection : IConnection
    {
        #region private variables
        /// <summary>
        /// Filled in by the validation callback during GoSecure, reset at its start, and read
        /// afterwards to build the SecurityState result.
        /// </summary>
        private SslPolicyErrors last_error = SslPolicyErrors.None;
        private X509ChainStatusFlags last_chain_satus = X509ChainStatusFlags.NoError;
        private X509Certificate last_cert = null;
        /// <summary>
        /// Set only while already secure; it changes what IsSecure requires and where GoSecure
        /// stores its new stream.
        /// </summary>
        private bool _secondSecureStream = false;
        #endregion

        #region Protected variables and properties
        protected abstract Stream UnsecureStream { get; }
        protected abstract Stream ActiveStream { get; set; }
        protected Stream SecureStream1 { get; set; }
        protected Stream SecureStream2 { get; set; }
        #endregion

        #region abstract IConnection Implementation
        /// <summary>
        /// Closes the outer TLS layer before the inner one, then the active stream, then the plain
        /// stream; UnsecureStream is closed but not cleared, since it has no setter.
        /// </summary>
        public override void Close()
        {
            if (SecureStream2 != null)
            {
                SecureStream2.Close();
                SecureStream2.Dispose();
                SecureStream2 = null;
            }

            if (SecureStream1 != null)
            {
                SecureStream1.Close();
                SecureStream1.Dispose();
                SecureStream1 = null;
            }

            if (ActiveStream != null)
            {
                ActiveStream.Close();
                ActiveStream.Dispose();
                ActiveStream = null;
            }

            if (UnsecureStream != null)
            {
                UnsecureStream.Close();
                UnsecureStream.Dispose();
            }
        }

        public override bool SetupSecondSecure()
        {
            // Second-stream mode is armed only when a TLS layer is already active; true is
            // returned either way.
            if(IsSecure())
            {
                _secondSecureStream = true;
            }
            return true;
        }

        public override bool IsSecure()
        {
            // In second-stream mode the connection counts as secure only once SecureStream2
            // exists, which lets GoSecure run once more.
            if (_secondSecureStream)
            {
                return ActiveStream != null && ActiveStream is SslStream && SecureStream2 != null;
            }
            else
            {
                return ActiveStream != null && (ActiveStream is SslStream);
            }
        }

        public override void RemoveSecure()
        {
            // Both SslStreams leave their inner stream open when closed, so closing them here
            // keeps the plain stream usable; SecureStream1 keeps its reference until Close.
            ActiveStream = UnsecureStream;

            if(SecureStream1!=null && SecureStream1 is SslStream)
            {
                SecureStream1.Close();
            }
            if(SecureStream2 != null && SecureStream2 is SslStream)
            {
                SecureStream2.Close();
            }
            SecureStream2 = null;
            _secondSecureStream = false;
        }

        public override SecurityState GoSecure(string serverName, bool IgnoreCertificateErrors, out X509Certificate cert)
        {
            cert = null;
            last_cert = null;
            last_error = SslPolicyErrors.None;
            last_chain_satus = X509ChainStatusFlags.NoError;

            // Refused when the subclass has no TLS support, when a first layer exists without
            // second-stream mode, or when a second layer already exists.
            if (!this.InterfaceSupportSecure() || (IsSecure() && !_secondSecureStream || SecureStream2 != null))
            {
                return SecurityState.NotSupported;
            }

            // Records the policy errors, a copy of the server certificate and the OR of every
            // chain status, then accepts only if errors are ignored or none were found.
            RemoteCertificateValidationCallback CallBack = delegate(object s, X509Certificate c, X509Chain cc, SslPolicyErrors ss)
            {
                last_error = ss;
                last_cert = new X509Certificate2(c.GetRawCertData());

                 foreach (X509ChainStatus cs in cc.ChainStatus)
                 {
                     last_chain_satus |= cs.Status;
                 }

                 if (IgnoreCertificateErrors || ss == SslPolicyErrors.None)
                     return true;
                 else
                     return false;
             };
            
            //Negotiation can take some time. Disable timeouts
            ActiveStream.ReadTimeout = -1;
            
            // Wraps whatever ActiveStream is now, so in second-stream mode this layer sits on top
            // of SecureStream1.
            SslStream secureStream = new SslStream(ActiveStream, true, CallBack, null);
            try
            {
                secureStream.AuthenticateAsClient(serverName);
                MessageHandler(String.Format("Certificate error: {0}", last_error));
                cert = last_cert;
                if (_secondSecureStream)
                {
                    SecureStream2 = secureStream;
                }
                else
                {
                    SecureStream1 = secureStream;
                }
                ActiveStream = secureStream;
            }
            catch (AuthenticationException e)
            {
                // On failure the new SslStream is closed, ActiveStream is left unchanged, and the
                // result is still computed from what the callback recorded.
                Console.WriteLine("Exception: {0}", e.Message);
                if (e.InnerException != null)
                {
                    Console.WriteLine("Inner exception: {0}", e.InnerException.Message);
                }
                Console.WriteLine("Authentication failed - closing the connection.");
                secureStream.Close();
            }
            // The SslPolicyErrors bits are cast to SecurityState, then chain flags add their own
            // bits: NotTimeValid adds CertifcateExpired, UntrustedRoot adds UntrustedRoot.
            SecurityState ret = (SecurityState)last_error;
            Array vals = Enum.GetValues(typeof(X509ChainStatusFlags));
            // NoError is zero, so it always matches and adds nothing.
            foreach (X509ChainStatusFlags cse in vals)
            {
                if ((last_chain_satus & cse) == cse)
                {
                    switch (cse)
                    {
                        case X509ChainStatusFlags.NoError:
                            break;
                        case X509ChainStatusFlags.NotTimeValid:
                            ret|=SecurityState.CertifcateExpired;
                            break;
                        case X509ChainStatusFlags.NotTimeNested:
                            break;
                        case X509ChainStatusFlags.NotTimeValid | X509ChainStatusFlags.NotTimeNested:
                            break;
                        case X509ChainStatusFlags.Revoked:
                            ret |= SecurityState.Revoked;
                            break;
                        case X509ChainStatusFlags.NotTimeValid | X509ChainStatusFlags.Revoked:
                            break;
                        case X509ChainStatusFlags.NotTimeNested | X509ChainStatusFlags.Revoked:
                            break;
                        case X509ChainStatusFlags.NotTimeValid | X509ChainStatusFlags.NotTimeNested | X509ChainStatusFlags.Revoked:
                            break;
                        case X509ChainStatusFlags.NotSignatureValid:
                            ret |= SecurityState.InvalidSignature;
                            break;
                        case X509ChainStatusFlags.NotValidForUsage:
                            break;
                        case X509ChainStatusFlags.UntrustedRoot: 
                            ret |= SecurityState.UntrustedRoot;
                            break;
                        case X509ChainStatusFlags.RevocationStatusUnknown:
                            ret |= SecurityState.RevocationOffline;
                            break;
                        case X509ChainStatusFlags.Cyclic:
                            break;
                        case X509ChainStatusFlags.InvalidExtension:
                            break;
                        case X509ChainStatusFlags.InvalidPolicyConstraints:
                            break;
                        case X509ChainStatusFlags.InvalidBasicConstraints:
                            break;
                        case X509ChainStatusFlags.InvalidNameConstraints:
                            break;
                        case X509ChainStatusFlags.HasNotSupportedNameConstraint:
                            break;
                        case X509ChainStatusFlags.HasNotDefinedNameConstraint:
                            break;
                        case X509ChainStatusFlags.HasNotPermittedNameConstraint:
                            break;
                        case X509ChainStatusFlags.HasExcludedNameConstraint:
                            break;
                        case X509ChainStatusFlags.PartialChain:
                            break;
                        case X509ChainStatusFlags.CtlNotTimeValid:
                            ret |= SecurityState.CertifcateExpired;
                            break;
                        case X509ChainStatusFlags.CtlNotSignatureValid:
                            ret |= SecurityState.InvalidSignature;
                            break;
                        case X509ChainStatusFlags.CtlNotValidForUsage:
                            break;
                        case X509ChainStatusFlags.OfflineRevocation:
                            ret |= SecurityState.RevocationOffline;
                            break;
                        case X509ChainStatusFlags.NoIssuanceChainPolicy:
                            break;
                    };
                }
            }

            last_cert = null;

            // A nonzero state is reported with the raw policy and chain flags; the value is
            // returned whether or not the handshake succeeded.
            if (ret != 0)
            {
                ErrorHandler(String.Format("SSL Error SecurityState:{0}({1}) {2}{0}({3}) {4}{0}({5}) {6}",Environment.NewLine,(int)ret,ret,(int)last_error,last_error,(int)last_chain_satus,last_chain_satus));
            }
            return ret;
        }

        #endregion
    }
}
