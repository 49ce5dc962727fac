/*
 * Turns DSA key specs into encodable key objects. EncodePublicKey and EncodePrivateKey check the
 * spec type, and each encoding copies the key value plus prime, subprime and generator into a
 * DsaParameters set. GetBytes builds nested DER: the three parameters as integers, then an
 * algorithm sequence of the object identifier and that parameter sequence, then an outer value
 * finished by SetSequenceTag. That outer value holds the key as a bit string for public keys, or
 * as an octet string after a version 0 for private keys. Equals compares parameters and value
 * through the interfaces, not by reference.
 */
using System;

namespace PaymentGateway {
  internal sealed class DsaKeyEncoder : KeyEncoder {
    internal DsaKeyEncoder() : base(null) {}
    internal DsaKeyEncoder(String name) : base(name) { }

    public override DsaKeyParameters EncodePublicKey(DsaKeySpec spec) {
      // Only a DsaPublicKeySpec passes this test; any other spec, null included, throws.
      if (!(spec is DsaPublicKeySpec)) {
        throw new Exception("KeySpec must be a DSA public key spec.");
      }

      return new DsaKeyEncoder.DsaPublicKeyEncoding((DsaPublicKeySpec)spec);
    }

    public override IPrivateKeyData EncodePrivateKey(DsaKeySpec spec) {
      // The same type test applies to private specs, and null also fails it.
      if (!(spec is DsaPrivateKeySpec)) {
        throw new Exception("KeySpec must be a DSA public key spec.");
      }

      return new DsaKeyEncoder.DsaPrivateKeyEncoding((DsaPrivateKeySpec)spec);
    }

    /// <summary>
    /// Holder of three integers kept in constructor order, built anew by each public or private
    /// encoding.
    /// </summary>
    private sealed class DsaParameters : INodeSet {
      private global::Asn1Integer nodeA = null;
      private global::Asn1Integer nodeB = null;
      private global::Asn1Integer nodeC = null;

      internal DsaParameters(global::Asn1Integer nodeA, global::Asn1Integer nodeB, global::Asn1Integer nodeC) {
        this.nodeA = nodeA;
        this.nodeB = nodeB;
        this.nodeC = nodeC;
      }

      public global::Asn1Integer GetNodeA() {
        return nodeA;
      }

      public global::Asn1Integer GetNodeB() {
        return nodeB;
      }

      public global::Asn1Integer GetNodeC() {
        return nodeC;
      }

      // The DSA names of the three: p, q and g.
      public Asn1Integer GetP() {
        return nodeA;
      }

      public Asn1Integer GetQ() {
        return nodeB;
      }

      public Asn1Integer GetG() {
        return nodeC;
      }
    }

    private sealed class DsaPublicKeyEncoding : IBlockWriter, IBlockFactory, DsaKeyParameters, IBytesProvider {
      private global::Asn1Integer publicValue = null;
      private INodeSet parameters = null;

      /// <summary>
      /// The public value is stored as the encoded key value, and prime, subprime and generator
      /// become the parameter set A, B, C.
      /// </summary>
      internal DsaPublicKeyEncoding(DsaPublicKeySpec spec) {
        publicValue = spec.PublicValue();
        parameters = new DsaKeyEncoder.DsaParameters(spec.Prime(), spec.SubPrime(), spec.Generator());
      }

      public global::Asn1Integer PublicValue() {
        return publicValue;
      }

      public INodeSet CreateBlockSet() {
        return parameters;
      }

      public Byte[] GetBytes() {
        Asn1Reader writer = new Asn1Reader();
        // The parameters are written as three INTEGERs (tag 2) in A, B, C order and collected
        // first, because the algorithm sequence nests them under tag 48.
        writer.WriteTaggedBytes(parameters.GetNodeA().ToByteArray(), 2);
        writer.WriteTaggedBytes(parameters.GetNodeB().ToByteArray(), 2);
        writer.WriteTaggedBytes(parameters.GetNodeC().ToByteArray(), 2);
        Byte[] parameterBytes = writer.GetEncodedBytes();
        writer = new Asn1Reader();
        // Object identifier of the DSA algorithm, followed by the parameter sequence.
        writer.WriteObjectId("1.2.840.10040.4.1");
        writer.WriteTaggedBytes(parameterBytes, 48);
        Byte[] algorithm = writer.GetEncodedBytes();
        writer = new Asn1Reader();
        writer.WriteTaggedBytes(publicValue.ToByteArray(), 2);
        Byte[] key = writer.GetEncodedBytes();
        // A new byte array starts zero-filled, so bits holds the encoded key after a leading zero
        // byte, which is the bit string's unused-bits count.
        Byte[] bits = new Byte[key.Length + 1];
        Array.Copy(key, 0, bits, 1, key.Length);
        key[0] = 0;
        writer = new Asn1Reader();
        // The algorithm sequence (tag 48) followed by the bit string (tag 3) gives the layout of
        // an X.509 SubjectPublicKeyInfo.
        writer.WriteTaggedBytes(algorithm, 48);
        writer.WriteTaggedBytes(bits, 3);
        writer.SetSequenceTag();
        return writer.GetEncodedBytes();
      }

      public override Int32 GetHashCode() {
        return base.GetHashCode();
      }

      public override Boolean Equals(Object obj) {
        // Any IBlockWriter with equal parameters and an equal public value counts as equal,
        // whatever its class; null or any other object gives false.
        if (!(obj is IBlockWriter)) {
          return false;
        }
        else {
          IBlockWriter other = (IBlockWriter)obj;
          INodeSet otherParameters = other.CreateBlockSet();
          return otherParameters.GetNodeA().Equals(parameters.GetNodeA()) && otherParameters.GetNodeB().Equals(parameters.GetNodeB()) && otherParameters.GetNodeC().Equals(parameters.GetNodeC()) && other.PublicValue().Equals(publicValue);
        }
      }
    }

    private sealed class DsaPrivateKeyEncoding : IBlockReader, IBlockFactory, IPrivateKeyData, IBytesProvider {
      private global::Asn1Integer privateValue = null;
      private INodeSet parameters = null;

      /// <summary>
      /// The value mapping matches the public encoding: the private value is the key value, and
      /// prime, subprime and generator become the parameters.
      /// </summary>
      internal DsaPrivateKeyEncoding(DsaPrivateKeySpec spec): base() {
        privateValue = spec.PrivateValue();
        parameters = new DsaKeyEncoder.DsaParameters(spec.Prime(), spec.SubPrime(), spec.Generator());
      }

      public global::Asn1Integer PrivateValue() {
        return privateValue;
      }

      public INodeSet CreateBlockSet() {
        return parameters;
      }

      public Byte[] GetBytes() {
        Asn1Reader writer = new Asn1Reader();
        writer.WriteTaggedBytes(parameters.GetNodeA().ToByteArray(), 2);
        writer.WriteTaggedBytes(parameters.GetNodeB().ToByteArray(), 2);
        writer.WriteTaggedBytes(parameters.GetNodeC().ToByteArray(), 2);
        Byte[] parameterBytes = writer.GetEncodedBytes();
        writer = new Asn1Reader();
        writer.WriteObjectId("1.2.840.10040.4.1");
        writer.WriteTaggedBytes(parameterBytes, 48);
        Byte[] algorithm = writer.GetEncodedBytes();
        writer = new Asn1Reader();
        writer.WriteTaggedBytes(privateValue.ToByteArray(), 2);
        Byte[] key = writer.GetEncodedBytes();
        writer = new Asn1Reader();
        // PKCS#8 layout: INTEGER 0, then the algorithm sequence, then the encoded private value
        // inside an OCTET STRING (tag 4).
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
        // Equality works as in the public encoding, but over IBlockReader and the private value.
        if (!(obj is IBlockReader)) {
          return false;
        }
        else {
          IBlockReader other = (IBlockReader)obj;
          INodeSet otherParameters = other.CreateBlockSet();
          return otherParameters.GetNodeA().Equals(parameters.GetNodeA()) && otherParameters.GetNodeB().Equals(parameters.GetNodeB()) && otherParameters.GetNodeC().Equals(parameters.GetNodeC()) && other.PrivateValue().Equals(privateValue);
        }
      }
    }
  }
}
