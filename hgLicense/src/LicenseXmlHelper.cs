using System;
using System.Xml;
using System.IO;

class LicenseXmlHelper
{
    public static string LicenseFile { get; set; }
    /// <summary> 
    /// Gets the license code.
    /// </summary> 
    /// <value>License Code.</value> 
    private string _licenseCode;
    public string LicenseCode
    {
        get { return _licenseCode; }
    }
    
    /// <summary> 
    /// Gets the licensed to string.
    /// </summary> 
    /// <value>Licensed To String.</value> 
    private string _licensedTo;
    public string LicensedTo
    {
        get
        {
            return _licensedTo;
        }
    }

    /// <summary> 
    /// Gets the product license of the product.
    /// </summary> 
    private string _product = String.Empty;

    private static string _strLicenseFile;


    
    public LicenseXmlHelper(string licenseFile)
    {
        _strLicenseFile = licenseFile; 
    }


    /// <summary> 
    /// Checks to see if product is licensed.
    /// </summary> 
    public bool IsProductLicensed(string product)
    {
        return GetProductLicense(product);
    }

    /// <summary> 
    /// Adds a new license. 
    /// </summary> 
    public void AddLicense(string product, string licensedTo, string LicenseCode)
    {
        if (!IsProductLicensed(product))
        {
            XmlAttribute Attrib = null;

            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(_strLicenseFile);

            // Create the new element
            XmlElement productNode = doc.CreateElement("license");

            // Add the attributes to the element
            Attrib = doc.CreateAttribute("product");
            Attrib.Value = product;
            // Add it to the new element
            productNode.Attributes.Append(Attrib);

            Attrib = doc.CreateAttribute("licensedto");
            Attrib.Value = licensedTo;
            productNode.Attributes.Append(Attrib);

            Attrib = doc.CreateAttribute("licensecode");
            Attrib.Value = LicenseCode;
            productNode.Attributes.Append(Attrib);

            // Add the element to the document
            doc.DocumentElement.AppendChild(productNode);

            // Save the document formatted
            doc.PreserveWhitespace = true;
            XmlTextWriter tw = new XmlTextWriter(_strLicenseFile, System.Text.Encoding.UTF8);
            tw.Formatting = Formatting.Indented;
            tw.Indentation = 2;
            doc.WriteTo(tw);
            tw.Close();
        }
    }

    /// <summary>
    /// Gets Product License name for specified product
    /// </summary>
    private bool GetProductLicense(string product)
    {
        bool fReturn = false;

        if ((product != null) && (_product != product))
        {
            // if there's no license file, write one
            if (!File.Exists(_strLicenseFile))
            {
                this.WriteLicenseFile();
            }
            // There is a license file, so look for the product
            XmlTextReader xmlReader = new XmlTextReader(_strLicenseFile);
            xmlReader.XmlResolver = null;

            while (xmlReader.ReadToFollowing("license"))
            {
                // Found the product to look for
                if (product.CompareTo(xmlReader.GetAttribute("product")) == 0)
                {
                    // Read the LicensedTo Value
                    _licensedTo = xmlReader.GetAttribute("licensedto");
                    // Read the LicenseCode Value
                    _licenseCode = xmlReader.GetAttribute("licensecode");

                    // Notify it was found
                    fReturn = true;
                    break;
                }
            }
            // close the xml
            xmlReader.Close();
        }
        return fReturn;
    }

    /// <summary> 
    /// Replaces an existing license. 
    /// </summary> 
    public void ReplaceLicense(string product, string licensedTo, string licenseCode)
    {
        bool blnChangesMade = false;

        //Open the Document
        XmlDocument doc = new XmlDocument();
        doc.XmlResolver = null;
        doc.Load(_strLicenseFile);

        // Loop through till we find the product
        foreach (XmlElement productNode in doc.DocumentElement.ChildNodes)
        {
            if (product.CompareTo(productNode.GetAttribute("product")) == 0)
            {
                // Found the product so update it
                productNode.GetAttributeNode("licensedto").Value = licensedTo;
                // Update the license code
                productNode.GetAttributeNode("licensecode").Value = licenseCode;

                // change made
                blnChangesMade = true;

                // exit the loop
                break;
            }
        }

        if (blnChangesMade)
        {
            // Save the document formatted
            doc.PreserveWhitespace = true;
            XmlTextWriter tw = new XmlTextWriter(_strLicenseFile, System.Text.Encoding.UTF8);
            tw.Formatting = Formatting.Indented;
            tw.Indentation = 2;
            doc.WriteTo(tw);
            tw.Close();
        }
    }

    /// <summary> 
    /// Saves a license.
    /// </summary> 
    public void SaveLicense(string product, string licensedTo, string licenseCode)
    {
        if (IsProductLicensed(product))
        {
            ReplaceLicense(product, licensedTo, licenseCode);
        }
        else
        {
            AddLicense(product, licensedTo, licenseCode);
        }
    }

    /// <summary> 
    /// Removes product.
    /// </summary> 
    public void RemoveLicense(string product)
    {
        bool blnChangesMade = false;

        // is the product licensed
        if (IsProductLicensed(product))
        {
            //Open the Document
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(_strLicenseFile);

            // Loop through till we find the product
            foreach (XmlElement productNode in doc.DocumentElement.ChildNodes)
            {
                if (product.CompareTo(productNode.GetAttribute("product")) == 0)
                {
                    // Delete the product license
                    doc.DocumentElement.RemoveChild(productNode);

                    // exit the loop
                    blnChangesMade = true;
                    break;
                }
            }

            if (blnChangesMade)
            {
                // Save the document formatted
                doc.PreserveWhitespace = true;
                XmlTextWriter tw = new XmlTextWriter(_strLicenseFile, System.Text.Encoding.UTF8);
                tw.Formatting = Formatting.Indented;
                tw.Indentation = 2;
                doc.WriteTo(tw);
                tw.Close();
            }
        }
    }

    private string GetLicensedTo(string product)
    {
        if (product != _product)
        {
            GetProductLicense(product);
        }
        return LicensedTo;
    }

    private string GetLicenseCode(string product)
    {
        if (product != _product)
        {
            GetProductLicense(product);
        }
        return LicenseCode;
    }

    public void WriteLicenseFile()
    {
        string sDir = Path.GetDirectoryName(_strLicenseFile);
        if (!Directory.Exists(sDir))
        {
            Directory.CreateDirectory(sDir);
        }
        XmlTextWriter xtw = new XmlTextWriter(_strLicenseFile, System.Text.Encoding.UTF8);       
        xtw.Formatting = System.Xml.Formatting.Indented;
        xtw.Indentation = 2;
        xtw.WriteStartDocument();
        xtw.WriteStartElement("licenses");

        xtw.WriteEndElement();

        xtw.WriteEndDocument();
        xtw.Flush();
        xtw.Close();
        xtw.Close();
    }


}
