namespace IconExtract
{
	// One 16-byte entry of the ICO directory, in the order GetIconEntries reads its fields.
	public struct IconEntry
	{
		public byte Width;
		public byte Height;
		public byte Colors;
		public byte Reserved;
		public ushort Planes;
		public ushort BitCount;
		public uint Size;
		public uint Offset;
	}
}
