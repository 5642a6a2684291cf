using ReportGenNet.Extensions;

namespace ReportGenNet
{
	/// <summary>
	/// Represents a single point in a report object.
	/// </summary>
	class PointData
	{
		/// <summary>
		/// Keyed by bare code; a repeated code overwrites the earlier value.
		/// </summary>
		private readonly AttributeMap m_attr;

		/// <summary>
		/// Constructs a new point data structure
		/// </summary>
		public PointData()
		{
			m_attr = new AttributeMap();
		}

		/// <summary>
		/// Adds an attribute
		/// </summary>
		/// <param name="key"></param>
		/// <param name="value"></param>
		public void AddAttr(string key, string value)
		{
			m_attr[key] = value;
		}

		/// <summary>
		/// Gets an attribute by its key
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public string GetAttr(string key)
		{
			return m_attr.GetValue(key);
		}

		/// <summary>
		/// Gets an attribute as a double FP number
		/// </summary>
		/// <param name="key"></param>
		/// <param name="dblVal"></param>
		/// <returns></returns>
		public bool GetAttrAsDouble(string key, out double dblVal)
		{
			return m_attr.GetValueAsDouble(key, out dblVal);
		}
	}
}
