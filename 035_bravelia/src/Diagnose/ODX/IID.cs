/*
 * Pairs a settable ID with a read-only Odx root. initialize takes the same ODXRoot type.
 */
namespace bravelia.Diagnose.ODX
{
	public interface IId
	{
		#region Methods

		void initialize(ODXRoot odx);

		#endregion

		#region Properties

		string ID { get; set; }
		ODXRoot Odx { get; }

		#endregion
	}

}
