/*
 * Collects the license and API key strings for the charting, signal, audio and weather components
 * in one place. They are constants, so the compiler copies each value into every place that uses
 * it.
 */
namespace LicenseKeys
{
	public static class LicenseKeyStrings
	{
		public const string LightningChartUltimate = "YOUR_LIGHTNINGCHART_ULTIMATE_LICENSE_KEY";

		public const string SignalReader = "YOUR_SIGNALREADER_LICENSE_KEY";

		public const string ChartManager = "YOUR_CHARTMANAGER_LICENSE_KEY";

		public const string SignalGenerator = "YOUR_SIGNALGENERATOR_LICENSE_KEY";

		public const string SpectrumCalculator = "YOUR_SPECTRUMCALCULATOR_LICENSE_KEY";

		public const string AudioInput = "YOUR_AUDIOINPUT_LICENSE_KEY";

		public const string AudioOutput = "YOUR_AUDIOOUTPUT_LICENSE_KEY";

		public const string WeatherBugGEO = "YOUR_WEATHERBUG_API_KEY";
	}
}
