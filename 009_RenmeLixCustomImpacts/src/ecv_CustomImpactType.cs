namespace RenmeLix.CustomImpacts
{
	/// <summary>
	/// The model types of the Custom Impacts wizard's first page.
	/// </summary>
	public enum ecv_CustomImpactType
	{
		CountFeatures = 0,
		CountItemsNearLocation,
		AddAmountsPerFeature,
		ClassifyAndCountByAttribute,
		ClassifyAndCountByProximity
	}
}
