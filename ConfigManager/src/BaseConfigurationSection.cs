/*
 * Loads and writes one settings section, keyed by the section class name, in a configuration file
 * given by path. Open creates and saves a default section when the file lacks one. Save reopens
 * the file and copies this instance's attributed values, nested elements included, onto the
 * section stored there.
 */
using System.Configuration;
using System.Reflection;

public abstract class BaseConfigurationSection<T> : ConfigurationSection where T : ConfigurationSection, new()
{
    public static T Open(string fileName)
    {
        Configuration cfg = GetConfig(fileName);

        if (cfg.Sections[typeof(T).Name] == null)
        {
            T section = new T();
            cfg.Sections.Add(typeof(T).Name, section);
            // Full mode writes every property, defaults included.
            cfg.Save(ConfigurationSaveMode.Full);
        }
        return cfg.Sections[typeof(T).Name] as T;
    }

    public void Save(string fileName)
    {
        Configuration cfg = GetConfig(fileName);
        T destination = (T)cfg.Sections[typeof(T).Name];
        // Values are copied rather than this instance being added because the instance stays tied
        // to the Configuration that loaded it. The section must already exist in the file, as Open
        // ensures.
        CopyProperties(this, destination);
        cfg.Save(ConfigurationSaveMode.Full);
    }

    private static void CopyProperties(ConfigurationElement source, ConfigurationElement destination)
    {
        foreach (PropertyInfo propInfo in source.GetType().GetProperties())
        {
            // The attribute check skips base members such as SectionInformation, as well as static
            // lists.
            if (propInfo.IsDefined(typeof(ConfigurationPropertyAttribute), false))
            {
                // If we've got another ConfigurationElement, copy it as well                    
                if (typeof(ConfigurationElement).IsAssignableFrom(propInfo.PropertyType))
                {
                    // Nested elements are filled in place, not replaced.
                    CopyProperties(
                        (ConfigurationElement)propInfo.GetValue(source, null),
                        (ConfigurationElement)propInfo.GetValue(destination, null)
                        );
                }
                else
                {
                    object propertyValue = propInfo.GetValue(source, null);
                    propInfo.SetValue(destination, propertyValue, null);
                }
            }
        }
    }

    private static Configuration GetConfig(string fileName)
    {
        ExeConfigurationFileMap map = new ExeConfigurationFileMap();
        map.ExeConfigFilename = fileName;
        return ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None);
    }
}
