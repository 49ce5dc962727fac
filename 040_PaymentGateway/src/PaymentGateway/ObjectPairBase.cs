namespace PaymentGateway {
  /// <summary>
  /// Base of the file-transfer clients built on a FileTransferChannel (first: the event sink,
  /// second: the owner's sync object), with the transfer events their data channel raises; a
  /// DeferredCall runs these on the owner's thread.
  /// </summary>
  internal class ObjectPairBase : FileTransferChannel {
    public ObjectPairBase(object first, object second) : base(first, second) {
    }

    /// <summary>A transfer starts (direction).</summary>
    public virtual void OnStartTransfer(int direction) {
    }

    /// <summary>A directory entry (name, time, is a directory, size, the raw line).</summary>
    public virtual void OnDirList(string name, string time, bool isDirectory, long size, string line) {
    }

    /// <summary>Bytes transferred so far in a direction, with the latest chunk.</summary>
    public virtual void OnTransfer(int direction, long count, byte[] data) {
    }

    /// <summary>A transfer ends (direction).</summary>
    public virtual void OnEndTransfer(int direction) {
    }
  }
}
