/*
 * One settings object kept in a static field, shared application-wide.
 */
namespace ElneTix
{
    public static class SettingsStaticClass
    {
        public static LandaVik.ECTGPSettings ApplicationLevelSettingsObj;
    }
}
