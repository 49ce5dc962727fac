/*
 * Turns RSA key specs into encodable key objects. A public spec gives an encoding that writes the
 * algorithm identifier with a NULL parameter and wraps a sequence of modulus and exponent in a bit
 * string. Private specs are split by type: an ExtendedKeySpec gets the full encoding, with nine
 * integers inside an octet string, and any other PairKeySpec gets a two-value holder. Each Equals
 * compares values through an interface, so objects of different classes can be equal.
 */
using System;

namespace PaymentGateway {
  internal sealed class RsaKeyEncoder : KeyEncoder {
    internal RsaKeyEncoder() : base(null) {}
    internal RsaKeyEncoder(String name) : base(name) {}

    public override DsaKeyParameters EncodePublicKey(DsaKeySpec spec) {
      if (!(spec is RsaPublicKeySpec)) {
        throw new Exception("KeySpec must be an RSA public key spec.");
      }

      return new RsaKeyEncoder.RsaPublicKeyEncoding((RsaPublicKeySpec)spec);
    }

    public override IPrivateKeyData EncodePrivateKey(DsaKeySpec spec) {
      Boolean check = spec is PairKeySpec;
      if (!check) {
        throw new Exception("KeySpec must be an RSA public key spec.");
      }

      // ExtendedKeySpec is itself a PairKeySpec, so this subclass test has to run before falling
      // back to the two-value encoding.
      check = !(spec is ExtendedKeySpec);
      if (!check) {
        return new RsaKeyEncoder.RsaPrivateKeyEncoding((ExtendedKeySpec)spec);
      }
      else {
        return new RsaKeyEncoder.RsaBasicKeyEncoding((PairKeySpec)spec);
      }
    }

    /// <summary>
    /// Keeps the modulus as the value returned by GetNode and the public exponent separately.
    /// </summary>
    private sealed class RsaPublicKeyEncoding : IBlockCursor, DsaKeyParameters, IBytesProvider, INodeProvider {
      private global::Asn1Integer modulus = null;
      private global::Asn1Integer publicExponent = null;

      internal RsaPublicKeyEncoding(RsaPublicKeySpec spec): base() {
        modulus = spec.Modulus();
        publicExponent = spec.PublicExponent();
      }

      public global::Asn1Integer PublicExponent() {
        return publicExponent;
      }

      public global::Asn1Integer GetNode() {
        return modulus;
      }

      public Byte[] GetBytes() {
        Asn1Reader writer = new Asn1Reader();
        // Algorithm content: the object identifier followed by a NULL, later nested under tag 48.
        writer.WriteObjectId("1.2.840.113549.1.1.1");
        writer.WriteNull();
        Byte[] algorithm = writer.GetEncodedBytes();
        writer = new Asn1Reader();
        // Modulus and then exponent form the inner sequence that becomes the bit string's payload.
        writer.WriteTaggedBytes(modulus.ToByteArray(), 2);
        writer.WriteTaggedBytes(publicExponent.ToByteArray(), 2);
        writer.SetSequenceTag();
        Byte[] key = writer.GetEncodedBytes();
        Byte[] bits = new Byte[key.Length + 1];
        Array.Copy(key, 0, bits, 1, key.Length);
        // The leading zero byte is the bit string's unused-bits count.
        bits[0] = 0;
        writer = new Asn1Reader();
        writer.WriteTaggedBytes(algorithm, 48);
        writer.WriteTaggedBytes(bits, 3);
        writer.SetSequenceTag();
        return writer.GetEncodedBytes();
      }

      public override Int32 GetHashCode() {
        return base.GetHashCode();
      }

      public override Boolean Equals(Object obj) {
        // Equal to any IBlockCursor with a matching node and public exponent.
        if (!(obj is IBlockCursor)) {
          return false;
        }
        else {
          IBlockCursor other = (IBlockCursor)obj;
          return other.GetNode().Equals(modulus) && other.PublicExponent().Equals(publicExponent);
        }
      }
    }

    /// <summary>
    /// Holds the two values of a plain PairKeySpec: Left as the node and Right as the second value.
    /// </summary>
    private sealed class RsaBasicKeyEncoding : IBlockSource, IPrivateKeyData, IBytesProvider, INodeProvider {
      private global::Asn1Integer node = null;
      private global::Asn1Integer secondValue = null;

      internal RsaBasicKeyEncoding(PairKeySpec spec): base() {
        node = spec.Left();
        secondValue = spec.Right();
      }

      public global::Asn1Integer SecondValue() {
        return secondValue;
      }

      public global::Asn1Integer GetNode() {
        return node;
      }

      public Byte[] GetBytes() {
        return null;
      }

      public override Int32 GetHashCode() {
        return base.GetHashCode();
      }

      public override Boolean Equals(Object obj) {
        if (!(obj is IBlockSource)) {
          return false;
        }
        else {
          IBlockSource other = (IBlockSource)obj;
          return other.GetNode().Equals(node) && other.SecondValue().Equals(secondValue);
        }
      }
    }

    private sealed class RsaPrivateKeyEncoding : IBlockStore, IBlockSource, IPrivateKeyData, IBytesProvider, INodeProvider {
      private global::Asn1Integer node = null;
      private global::Asn1Integer secondValue = null;
      private global::Asn1Integer nodeD = null;
      private global::Asn1Integer nodeE = null;
      private global::Asn1Integer nodeF = null;
      private global::Asn1Integer nodeG = null;
      private global::Asn1Integer nodeH = null;
      private global::Asn1Integer nodeI = null;

      internal RsaPrivateKeyEncoding(ExtendedKeySpec spec): base() {
        // The cast matters: ExtendedKeySpec hides Left, so through PairKeySpec this yields the
        // first constructor argument, while nodeI below gets the eighth.
        node = ((PairKeySpec)spec).Left();
        secondValue = spec.Right();
        nodeD = spec.SubPrime();
        nodeE = spec.Generator();
        nodeF = spec.PublicValue();
        nodeG = spec.PrivateValue();
        nodeH = spec.Cofactor();
        nodeI = spec.Left();
      }

      public global::Asn1Integer GetNodeD() {
        return nodeD;
      }

      public global::Asn1Integer GetNodeE() {
        return nodeE;
      }

      public global::Asn1Integer GetNodeF() {
        return nodeF;
      }

      public global::Asn1Integer GetNodeG() {
        return nodeG;
      }

      public global::Asn1Integer GetNodeH() {
        return nodeH;
      }

      public global::Asn1Integer GetNodeI() {
        return nodeI;
      }

      public global::Asn1Integer SecondValue() {
        return secondValue;
      }

      public global::Asn1Integer GetNode() {
        return node;
      }

      public Byte[] GetBytes() {
        Asn1Reader writer = new Asn1Reader();
        writer.WriteObjectId("1.2.840.113549.1.1.1");
        writer.WriteNull();
        Byte[] algorithm = writer.GetEncodedBytes();
        writer = new Asn1Reader();
        // Inner sequence: INTEGER 0, then node, nodeD, secondValue, nodeE through nodeI. This is
        // the ExtendedKeySpec constructor argument order, so secondValue comes third, after nodeD.
        writer.WriteInteger(0);
        writer.WriteTaggedBytes(node.ToByteArray(), 2);
        writer.WriteTaggedBytes(nodeD.ToByteArray(), 2);
        writer.WriteTaggedBytes(secondValue.ToByteArray(), 2);
        writer.WriteTaggedBytes(nodeE.ToByteArray(), 2);
        writer.WriteTaggedBytes(nodeF.ToByteArray(), 2);
        writer.WriteTaggedBytes(nodeG.ToByteArray(), 2);
        writer.WriteTaggedBytes(nodeH.ToByteArray(), 2);
        writer.WriteTaggedBytes(nodeI.ToByteArray(), 2);
        writer.SetSequenceTag();
        Byte[] key = writer.GetEncodedBytes();
        writer = new Asn1Reader();
        // The outer layout matches the DSA private key: version 0, the algorithm sequence, and the
        // inner sequence inside an octet string (tag 4).
        writer.WriteInteger(0);
        writer.WriteTaggedBytes(algorithm, 48);
        writer.WriteTaggedBytes(key, 4);
        writer.SetSequenceTag();
        return writer.GetEncodedBytes();
      }

      public override Int32 GetHashCode() {
        return base.GetHashCode();
      }

      public override Boolean Equals(Object obj) {
        // Compares all eight values in the same order in which GetBytes writes them.
        if (!(obj is IBlockStore)) {
          return false;
        }
        else {
          IBlockStore other = (IBlockStore)obj;
          return other.GetNode().Equals(node) && other.GetNodeD().Equals(nodeD) && other.SecondValue().Equals(secondValue) && other.GetNodeE().Equals(nodeE) && other.GetNodeF().Equals(nodeF) && other.GetNodeG().Equals(nodeG) && other.GetNodeH().Equals(nodeH) && other.GetNodeI().Equals(nodeI);
        }
      }
    }
  }
}
