// Stands for SnmpSharpNet's SNMPv3 types (SecureAgentParameters, SnmpV3Packet, the USM header,
// AuthenticationDigests, PrivacyProtocols, SNMPV3ReportError). SNMPv3 is not available here: these
// only hold the names the callers set, and UdpTarget.Request refuses them with SnmpV3Packet.NotAvailable.
using System;

namespace SnmpSharpNet
{
    public enum AuthenticationDigests
    {
        None,
        MD5,
        SHA1
    }

    public enum PrivacyProtocols
    {
        None,
        DES,
        AES128
    }

    public class SecureAgentParameters : IAgentParameters
    {
        public SnmpVersion Version { get { return SnmpVersion.Ver3; } }
        public OctetString ContextName { get; } = new OctetString("");
        public OctetString SecurityName { get; } = new OctetString("");
        public bool Reportable { get; set; }

        public SecureAgentParameters() { }

        public SecureAgentParameters(SecureAgentParameters other)
        {
            ContextName.Set(other.ContextName.ToArray());
            SecurityName.Set(other.SecurityName.ToArray());
            Reportable = other.Reportable;
        }

        public void Reset()
        {
            ContextName.Set("");
            SecurityName.Set("");
            Reportable = false;
        }

        public void noAuthNoPriv(string securityName) { authPriv(securityName, AuthenticationDigests.None, "", PrivacyProtocols.None, ""); }

        public void authNoPriv(string securityName, AuthenticationDigests digest, string secret) { authPriv(securityName, digest, secret, PrivacyProtocols.None, ""); }

        public void authPriv(string securityName, AuthenticationDigests digest, string secret, PrivacyProtocols privacy, string privacySecret)
        {
            SecurityName.Set(securityName);
        }
    }

    public class UserSecurityModel
    {
        public int EngineTime { get; set; }
    }

    public class SnmpV3Packet : SnmpPacket
    {
        internal const string NotAvailable = "SNMPv3 is not available here (the SnmpSharpNet stand-in codes v1 and v2c only)";

        public SnmpV3Packet() : base(SnmpVersion.Ver3) { }

        public UserSecurityModel USM { get; } = new UserSecurityModel();
        public Pdu ScopedPdu { get { return Pdu; } }

        public override void SetBuffer(byte[] buffer, int length) { throw new NotSupportedException(NotAvailable); }
    }

    public static class SNMPV3ReportError
    {
        public static string TranslateError(SnmpV3Packet packet) { return SnmpV3Packet.NotAvailable; }
    }
}
