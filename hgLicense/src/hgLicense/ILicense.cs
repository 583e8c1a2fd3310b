using System;
using System.Collections;

namespace hgLicense
{

	/// <summary>
	/// Summary description for ILicense.
	/// </summary>
	public interface ILicense
	{
		/// <summary>
		/// Set the  path to the LicenseInfo.xml file.
		/// </summary>
		/// <value>String to path to LicenseInfo.xml.</value>
		string LicenseFile
		{
			set;
		}
		/// <summary>
		/// Tells whether product evaluation is licensed.
		/// </summary>
		/// <returns>True if product is licensed, otherwise false.</returns>
		bool IsLicensed();
		/// <summary>
		/// Assigns the LicensedTo and the LicenseCode to the product.
		/// </summary>
		/// <param name="licensedTo">LicenseTo Field.</param>
		/// <param name="licenseCode">LicenseCode Field.</param>
		/// <returns>True on success.</returns>
		bool SetLicense(string licensedTo, string licenseCode);

		/// <summary>
		/// Gets string containing error description.
		/// Used in exception handling.
		/// </summary>
		/// <value>String describing license error.</value>
		string ErrorString
		{
			get;
		}
		/// <summary>
		/// Gets licence code string used to test whether a program is licensed.
		/// </summary>
		/// <value>License Code.</value>
		string LicenseCode
		{
			get;
		}
		/// <summary>
		/// Gets string containing third party info 
		/// indicating whose license the product is licensed.
		/// </summary>
		/// <value>Licensed to.</value>
		string LicensedTo
		{
			get;
		}
		/// <summary>
		/// Gets the license product string.
		/// </summary>
		/// <value>Licensed product.</value>
		string Product
		{
			get;
		}
		///<summary>
		///Gets number of users licensed.
		///</summary>
		///<value>Number of users licensed.</value>
		int MaxUsers
		{
			get;
		}
		/// <summary>
		/// Computes the base license code.
		/// </summary>
		/// <returns>Computed license string.</returns>
		string ComputeBaseCode();
        string ProductId { get; }

        /// <summary>
        /// Provides the name of the licensed product
        /// </summary>
        /// <returns>Name of the licensed product</returns>
        string LicensedProduct();
        bool CreateIfNotExist { set; get; }

        /// <summary>
        /// Returns Hashtable of all BrireRen programs.
        /// </summary>
        Hashtable Programs();

        /// <summary>
        /// Returns Hashtable of all BrireRen products.
        /// </summary>
        Hashtable Products();
    }
}
