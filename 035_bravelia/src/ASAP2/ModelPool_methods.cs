/*
 * Small immutable carriers used by the model: one pairs a measurement with an index and optional
 * preferred event channels, the other reports which nodes changed and how.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
	public sealed class DAQMeasurement
    {
		public readonly A2LMEASUREMENT Measurement;
		public readonly int Index;
		public readonly IList<ushort> DesiredEventChannels;

		public DAQMeasurement(A2LMEASUREMENT measurement, int index = 0, IList<ushort> desiredEventChannels = null)
		{
			Measurement = measurement;
			Index = index;
			DesiredEventChannels = desiredEventChannels;
		}
	}

	public sealed class ModelChangedEventArgs : EventArgs
	{
		public readonly A2LChangedType Type;
		public readonly IEnumerable<A2LNODE> Nodes;

		internal ModelChangedEventArgs(A2LChangedType type, IEnumerable<A2LNODE> nodes) : base() => (Type, Nodes) = (type, nodes);
		/// <summary>
		/// Wraps a single node in a one-element array so handlers always read a sequence.
		/// </summary>
		internal ModelChangedEventArgs(A2LChangedType type, A2LNODE node) : base() => (Type, Nodes) = (type, new A2LNODE[] { node });
	}
}
