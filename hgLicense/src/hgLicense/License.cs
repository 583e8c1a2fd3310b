/*
 * Keeps a fixed catalogue of products and the programs each one unlocks, and checks, creates and
 * stores licenses for the program currently set. The constructor builds two hashtables keyed by
 * name, programs and products, and every later lookup goes through them. Setting LicenseFile
 * creates the XML helper that reads and writes stored licenses; without a path nothing is
 * persisted and LicensedProduct can only hand out an in-memory trial. Set Program before
 * LicensedProduct or SetLicense, since its setter fills Product and ProductId, which the code
 * hashing depends on. A license code is ProductId, mcstrSep1, the user count, mcstrSep2 and an MD5
 * base code over LicensedTo, ProductId and MaxUsers.
 */
using System;
using System.Collections;
using System.IO;
using System.Security;
using System.Security.Cryptography;
using System.Text;

///<summary>
/// Manages license for BrireRen products.
/// Do not use the Set function without an LicenseFile 
/// assigned. This class is Case Sensitive.
///</summary> 
namespace hgLicense
{
    /// <summary>
    /// A runnable program keyed by Name; TrialProduct must be a key of the products table, because
    /// the Program setter looks the product up by it and reads its Id.
    /// </summary>
    public class HgProgram
    {
        public string Name { get; set; }
        public string TrialProduct { get; set; }
    }

    /// <summary>
    /// A licensable product: Id opens every license code issued for it, and Programs holds each
    /// program its license unlocks, keyed by program name.
    /// </summary>
    public class Product
    {
        public Hashtable Programs;
        public Product()
        {
            Programs = new System.Collections.Hashtable();
        }
        public string Name { get; set; }
        public string Id { get; set; }
        public string OrderUrl { get; set; }
        public string OrderEarly { get; set; }
        public void AddProgram(HgProgram prog)
        {
            // Hashtable.Add throws ArgumentException on a duplicate key, so a given program can be
            // added to one product only once.
            Programs.Add(prog.Name, prog);
        }
    }

    /// <summary>
    /// Implements ILicense over the product table built in the constructor; Program, Product,
    /// ProductId, LicensedTo, LicenseCode and MaxUsers are overwritten by each check, so one
    /// instance serves one program at a time.
    /// </summary>
    public class License : ILicense
    {

        #region Constants for license codes
        /// <summary>
        /// Animated Gif Recorder product.
        /// </summary>
        public const string ProductAnimatedGifRecorder = "Animated Gif Recorder";
        /// <summary>
        /// Each Id starts the license codes of its product and is part of the hashed input in
        /// ComputeBaseCode, so changing one invalidates every code already issued for that product.
        /// </summary>
        private const string ProductAnimatedGifId = "HGAG";


        /// <summary>
        /// BrireRen product.
        /// </summary>
        public const string ProductBrireRenName = "BrireRen";
        /// <summary>
        /// Paired in the constructor with ProductBrireRenName for prodHG, not with a product of its
        /// own name.
        /// </summary>
        private const string ProductHelpEditorId = "HGHE";

        /// <summary>
        /// Help Capture product.
        /// </summary>
        public const string ProductHelpCaptureName = "Help Capture";
        private const string ProductHelpCaptureId = "HGHC";

        /// <summary>
        /// BrireRen for Visual Studio.NET addin
        /// </summary>
        public const string ProductBrireRenVSName = "BrireRen for Visual Studio.NET";
        private const string ProductBrireRenVSId = "HGVS";

        /// <summary>
        /// BrireRen for Microsoft Access addin
        /// </summary>
        public const string ProductBrireRenAccessName = "BrireRen for Microsoft Access";
        private const string ProductBrireRenAccessId = "HGMA";

        /// <summary>
        /// BrireRen for Visual Basic 6 addin
        /// </summary>
        public const string ProductBrireRenVB6Name = "BrireRen for Visual Basic 6";
        private const string ProductBrireRenVB6Id = "HGVB";

        /// <summary>
        /// BrireRen for Visual Studio.NET addin
        /// </summary>
        public const string ProductBrireRenVSaddinName = "BrireRen for Visual Studio.NET Add-In";
        /// <summary>
        /// Add-in products have Ids distinct from the full products, yet the constructor gives them
        /// the full products' order constants.
        /// </summary>
        private const string ProductBrireRenVSaddinId = "HAVS";

        /// <summary>
        /// BrireRen for Microsoft Access addin
        /// </summary>
        public const string ProductBrireRenAccessAddinName = "BrireRen for Microsoft Access Add-In";
        private const string ProductBrireRenAccessAddinId = "HAMA";

        /// <summary>
        /// BrireRen for Visual Basic 6  addin
        /// </summary>
        public const string ProductBrireRenVB6addinName = "BrireRen for Visual Basic 6 Add-In";
        private const string ProductBrireRenVB6AddinId = "HAVB";

        /// <summary>
        /// BrireRen Enterprise
        /// </summary>
        public const string ProductBrireRenAllName = "BrireRen Enterprise";
        private const string ProductBrireRenAllId = "HGAL";

        /// <summary>
        /// Url to direct users to the link to purchase the product.
        /// </summary>
        private const string ProductAnimatedGifOrderUrl = "http://www.orders.example/orderag.htm";
        /// <summary>
        /// Copied into each Product's OrderUrl by the constructor; several products share one of
        /// these values.
        /// </summary>
        private const string ProductHelpEditorOrderUrl = "http://www.orders.example/orderhg.htm";
        private const string ProductHelpCaptureOrderUrl = "http://www.orders.example/orderhc.htm";
        private const string ProductBrireRenVSOrderUrl = "http://www.orders.example/orderhgvs.htm";
        private const string ProductBrireRenAccessOrderUrl = "http://www.orders.example/orderhgac.htm";
        private const string ProductBrireRenVB6OrderUrl = "http://www.orders.example/orderhgvb.htm";
        private const string ProductBrireRenAllOrderUrl = "http://www.orders.example/orderhgal.htm";

        /// <summary>
        /// For any evaluation software (after initial 30-day trial): Insert Share-It URL with embedded affiliate link
        /// leave empty otherwise, where to order products (can be different than OrderUrl
        /// </summary>
        private const string ProductHelpEditorOrderEarly = "";
        /// <summary>
        /// Copied unchanged into each Product's OrderEarly; nothing in this class reads them back.
        /// </summary>
        private const string ProductHelpCaptureOrderEarly = "";
        private const string ProductBrireRenVSOrderEarly = "https://secure.shareit.com/shareit/checkout.html?productid=YOUR_PRODUCT_ID_VS";
        private const string ProductBrireRenAccessOrderEarly = "https://secure.shareit.com/shareit/checkout.html?productid=YOUR_PRODUCT_ID_ACCESS";
        private const string ProductBrireRenVB6OrderEarly = "https://secure.shareit.com/shareit/checkout.html?productid=YOUR_PRODUCT_ID_VB6";
        private const string ProductBrireRenAllOrderEarly = "";
        private const string ProductAnimatedGifRecorderOrderEarly = "";
        #endregion

        #region Programs
        // programs
        public const string ProgramHelpEditor = "Help Editor";
        /// <summary>
        /// These names are the keys of the programs table and the only non-empty values Program
        /// accepts; some equal product names, which is harmless because programs and products sit
        /// in separate tables.
        /// </summary>
        public const string ProgramHelpCapture = "Help Capture";
        public const string ProgramAnimatedGifRecorder = "Animated Gif Recorder";
        public const string ProgramAnimatedGifEditor = "Animated Gif Editor";
        public const string ProgramBrireRenVS = "BrireRen for Visual Studio.NET";
        public const string ProgramBrireRenVB6 = "BrireRen for Visual Basic 6";
        public const string ProgramBrireRenAccess = "BrireRen for Microsoft Access";
        #endregion

        #region Private variables
        /// <summary>
        /// Created only when LicenseFile is set to a non-empty path and null until then, which is
        /// why callers check PersistLicense before using it.
        /// </summary>
        private LicenseXmlHelper mLicenseXmlHelper;
        /// <summary>
        /// A LicensedTo value that starts with this prefix marks a trial; the rest is the end date
        /// in yy-MM-dd form, written by SetTrial and parsed by IsTrialExpired.
        /// </summary>
        private const string mcstrTrialUntil = "Trial Until ";
        private const string mcstrInvalidLicense = "Invalid license";
        /// <summary>
        /// These two separators split a license code into ProductId, user count and base code, so
        /// neither may occur inside a ProductId or inside the user count.
        /// </summary>
        private const string mcstrSep1 = "4TPS";
        private const string mcstrSep2 = "HLPGN";
        private const int mclngDaysFreeTrial = 30;
        private const int mclngMaxUsersDefault = 1;

        /// <summary>
        /// Starts as an empty string from the constructor, so PersistLicense stays false until a
        /// path is assigned.
        /// </summary>
        private string _licenseFile;
        /// <summary>
        /// Holds the base code computed by SetTrial for AssembleLicenseCode to append;
        /// InterpretLicenseCode does not set it.
        /// </summary>
        private string mstrBaseCode;

        /// <summary>
        /// Kept as fields so the same instance can be added to the programs table and to several
        /// products.
        /// </summary>
        HgProgram progHE;
        HgProgram progHC;
        HgProgram progHGVS;
        HgProgram progHGAC;
        HgProgram progHGVB;
        HgProgram progAGR;
        HgProgram progAGE;

        Product prodAG;
        Product prodHG;
        Product prodHC;
        Product prodHGVS;
        Product prodHGVSaddin;
        Product prodHGAC;
        Product prodHGACaddin;
        Product prodHGVB;
        Product prodHGVBaddin;
        Product prodHGALL;

        /// <summary>
        /// Both tables are built once in the constructor; Programs() and Products() return them
        /// directly, so callers share these instances.
        /// </summary>
        Hashtable products;
        Hashtable programs;
        #endregion

        #region Properties
        /// <summary>
        /// A new non-empty path creates a new helper; null or empty keeps the old helper, but
        /// PersistLicense then turns false, so nothing is read or written. The helper keeps its
        /// path in a static field, so the latest path assigned applies to every helper.
        /// </summary>
        public string LicenseFile { 
            get { return _licenseFile; }
            set {
                _licenseFile = value;
                if (PersistLicense())
                {
                    mLicenseXmlHelper = new LicenseXmlHelper(value);
                }
            } 
        }

        /// <summary>
        /// Returns the number of days of the free trial.
        /// </summary>
        public int DaysFreeTrial
        {
            get { return mclngDaysFreeTrial; }
        }

        /// <summary>
        /// When true, the constructor default, LicensedProduct issues and saves a trial if no
        /// stored license applies.
        /// </summary>
        public bool CreateIfNotExist
        {
            get;
            set;
        }
        #endregion

        /// <summary>
        /// Builds the program and product tables: a product's Programs lists each program its
        /// license unlocks, so prodHGALL lists all seven programs while each add-in product lists
        /// only one.
        /// </summary>
        public License()
        {
            this.MaxUsers = mclngMaxUsersDefault;
            this.CreateIfNotExist = true;
            this._licenseFile = "";

            // programs
            progHE = new HgProgram() { Name = ProgramHelpEditor, TrialProduct = ProductBrireRenName };
            progHC = new HgProgram() { Name = ProgramHelpCapture, TrialProduct= ProductHelpCaptureName };
            
            // Each of these three programs takes its trial from its add-in product, not from the
            // full product that bundles the other programs.
            progHGVS = new HgProgram() { Name = ProgramBrireRenVS, TrialProduct= ProductBrireRenVSaddinName };
            progHGAC = new HgProgram() { Name = ProgramBrireRenAccess, TrialProduct=ProductBrireRenAccessAddinName };
            progHGVB = new HgProgram() { Name = ProgramBrireRenVB6, TrialProduct=ProductBrireRenVB6addinName };
            progAGE = new HgProgram() { Name = ProgramAnimatedGifEditor, TrialProduct=ProductAnimatedGifRecorder };
            progAGR = new HgProgram() { Name = ProgramAnimatedGifRecorder, TrialProduct=ProductAnimatedGifRecorder };

            // Keys are program names, and Add throws on a duplicate, so two programs can't share a
            // name.
            programs = new Hashtable();
            programs.Add(progAGE.Name, progAGE);
            programs.Add(progAGR.Name, progAGR);
            programs.Add(progHE.Name, progHE);
            programs.Add(progHC.Name, progHC);
            programs.Add(progHGVS.Name, progHGVS);
            programs.Add(progHGAC.Name, progHGAC);
            programs.Add(progHGVB.Name, progHGVB);

            prodAG = new Product() { Name = ProductAnimatedGifRecorder, Id = ProductAnimatedGifId, OrderUrl = ProductAnimatedGifOrderUrl, OrderEarly = ProductAnimatedGifRecorderOrderEarly};
            prodAG.AddProgram(progAGE);
            prodAG.AddProgram(progAGR);

            // prodHG takes ProductHelpEditorId and the help editor order constants although its
            // Name is ProductBrireRenName.
            prodHG = new Product() { Name = ProductBrireRenName, Id = ProductHelpEditorId, OrderUrl = ProductHelpEditorOrderUrl, OrderEarly = ProductHelpEditorOrderEarly};
            prodHG.AddProgram(progHE);
            prodHG.AddProgram(progHC);
            prodHG.AddProgram(progAGE);
            prodHG.AddProgram(progAGR);

            prodHC = new Product() { Name = ProductHelpCaptureName, Id = ProductHelpCaptureId, OrderUrl = ProductHelpCaptureOrderUrl, OrderEarly = ProductHelpCaptureOrderEarly};
            prodHC.AddProgram(progHC);

            prodHGVS = new Product() { Name = ProductBrireRenVSName, Id = ProductBrireRenVSId, OrderUrl = ProductBrireRenVSOrderUrl, OrderEarly = ProductBrireRenVSOrderEarly};
            prodHGVS.AddProgram(progHE);
            prodHGVS.AddProgram(progHC);
            prodHGVS.AddProgram(progHGVS);
            prodHGVS.AddProgram(progAGE);
            prodHGVS.AddProgram(progAGR);

            prodHGAC = new Product() { Name = ProductBrireRenAccessName, Id = ProductBrireRenAccessId, OrderUrl = ProductBrireRenAccessOrderUrl, OrderEarly = ProductBrireRenAccessOrderEarly};
            prodHGAC.AddProgram(progHE);
            prodHGAC.AddProgram(progHC);
            prodHGAC.AddProgram(progHGAC);
            prodHGAC.AddProgram(progAGE);
            prodHGAC.AddProgram(progAGR);

            prodHGVB = new Product() { Name = ProductBrireRenVB6Name, Id = ProductBrireRenVB6Id, OrderUrl = ProductBrireRenVB6OrderUrl, OrderEarly = ProductBrireRenVB6OrderEarly};
            prodHGVB.AddProgram(progHE);
            prodHGVB.AddProgram(progHC);
            prodHGVB.AddProgram(progHGVB);
            prodHGVB.AddProgram(progAGE);
            prodHGVB.AddProgram(progAGR);

            prodHGVSaddin = new Product() { Name = ProductBrireRenVSaddinName, Id = ProductBrireRenVSaddinId, OrderUrl = ProductBrireRenVSOrderUrl, OrderEarly = ProductBrireRenVSOrderEarly};
            prodHGVSaddin.AddProgram(progHGVS);

            prodHGACaddin = new Product() {Name = ProductBrireRenAccessAddinName, Id = ProductBrireRenAccessAddinId, OrderUrl = ProductBrireRenAccessOrderUrl, OrderEarly = ProductBrireRenAccessOrderEarly};
            prodHGACaddin.AddProgram(progHGAC);

            prodHGVBaddin = new Product() { Name = ProductBrireRenVB6addinName, Id = ProductBrireRenVB6AddinId, OrderUrl = ProductBrireRenVB6OrderUrl, OrderEarly = ProductBrireRenVB6OrderEarly};
            prodHGVBaddin.AddProgram(progHGVB);

            // prodHGALL reuses the Access order constants rather than the ProductBrireRenAll ones.
            prodHGALL = new Product() { Name = ProductBrireRenAllName, Id = ProductBrireRenAllId, OrderUrl = ProductBrireRenAccessOrderUrl, OrderEarly = ProductBrireRenAccessOrderEarly};
            prodHGALL.AddProgram(progHE);
            prodHGALL.AddProgram(progHC);
            prodHGALL.AddProgram(progHGVS);
            prodHGALL.AddProgram(progHGAC);
            prodHGALL.AddProgram(progHGVB);
            prodHGALL.AddProgram(progAGE);
            prodHGALL.AddProgram(progAGR);

            
            // Keys are product names, which is what TrialProduct, the Product setter and the
            // product attribute in the license file all use.
            products = new Hashtable();
            products.Add(prodAG.Name, prodAG);
            products.Add(prodHC.Name, prodHC);
            products.Add(prodHG.Name, prodHG);
            products.Add(prodHGVS.Name, prodHGVS);
            products.Add(prodHGAC.Name, prodHGAC);
            products.Add(prodHGVB.Name, prodHGVB);
            products.Add(prodHGVSaddin.Name, prodHGVSaddin);
            products.Add(prodHGACaddin.Name, prodHGACaddin);
            products.Add(prodHGVBaddin.Name, prodHGVBaddin);
            products.Add(prodHGALL.Name, prodHGALL);
        }

        /// <summary>
        /// Returns Hashtable of all BrireRen programs.
        /// </summary>
        /// <returns>Hashtable of all BrireRen programs.</returns>
        public Hashtable Programs()
        {
            return programs;
        }

        /// <summary>
        /// Returns Hashtable of all BrireRen products.
        /// </summary>
        /// <returns></returns>
        public Hashtable Products()
        {
            return products;
        }

        /// <summary>
        /// True once a non-empty path is set; guards every read or write of the license file.
        /// </summary>
        private bool PersistLicense()
        {
            return !string.IsNullOrEmpty(this.LicenseFile);
        }

        /// <summary>
        /// Returns true if any product in the BrireRen suite is licensed.
        /// </summary>
        /// <returns>true if any product is licensed, otherwise false.</returns>
        public bool IsLicensed()
        {
            // Runs the full LicensedProduct check, so it may also create and save a trial as a
            // side effect when CreateIfNotExist is true.
            return !string.IsNullOrEmpty(this.LicensedProduct());
        }

        /// <summary>
        /// Given a product, determines if that product is licensed.
        /// </summary>
        /// <param name="product">Product Name.</param>
        /// <returns>true if product is licensed, otherwise false.</returns>
        public bool IsLicensed(string product)
        {
            // Don't check for a trial, they should use the setLicense method to put "Trial Until.."
            return mLicenseXmlHelper.IsProductLicensed(product);
        }

        /// <summary>
        /// Returns BrireRen product that is currently licensed.
        /// </summary>
        /// <returns>BrireRen product that is licensed, empty string if none.</returns>
        public string LicensedProduct()
        {
            // Scans every product whose Programs contains the current Program and asks the file
            // for a license stored under that product's name; a valid full license is returned at
            // once, while a valid trial is only remembered so that a later full license can still
            // win.
            string returnProduct = "";
            if (this.PersistLicense())
            {
                // Hashtable enumeration order is not insertion order, so when several products
                // hold valid trials, the last one enumerated is the one remembered.
                foreach (Product prod in this.products.Values)
                {
                    foreach (HgProgram prog in prod.Programs.Values)
                    {
                        // see if the program is licensed
                        if ((this.Program == prog.Name) && (mLicenseXmlHelper.IsProductLicensed(prod.Name)))
                        {
                            // Copying the stored values onto the instance lets IsValid, IsTrial
                            // and IsTrialExpired below test this product's license.
                            this.LicensedTo = mLicenseXmlHelper.LicensedTo;
                            this.LicenseCode = mLicenseXmlHelper.LicenseCode;
                            // extract max users
                            string[] strArray = GetStringInBetween(mcstrSep1, mcstrSep2, this.LicenseCode, false, false);
                            int lngParse = 1;
                            if (int.TryParse(strArray[0], out lngParse))
                            {
                                this.MaxUsers = lngParse;
                            }

                            // The non-short-circuit & evaluates all three, so IsValid always runs;
                            // it re-parses the code, overwriting ProductId and MaxUsers and
                            // possibly ErrorString, even when an earlier test already failed.
                            if ((!this.IsTrialExpired()) & (!this.IsBlocked()) & (this.IsValid()))
                            {
                                if (this.IsTrial())
                                {
                                    returnProduct = prod.Name;
                                }
                                else
                                {
                                    // A valid non-trial license ends the scan at once with this
                                    // product.
                                    return prod.Name;
                                }
                            }
                        }
                    }
                }
            }
            // give the program(s) are expired/blocked return empty string
            if (this.IsTrialExpired() || this.IsBlocked())
            {
                // This test uses whatever LicensedTo and LicenseCode were read last in the scan,
                // or the values already on the instance if nothing matched; a null LicensedTo
                // counts as no trial.
                return string.Empty;
            }

            // A trial is issued only when the scan found no product; SetTrial takes the product
            // from the current program's TrialProduct and builds its code, and SaveLicense writes
            // it when a file path is set.
            if (string.IsNullOrEmpty(returnProduct) && this.CreateIfNotExist)
            {
                foreach (Product prod in this.products.Values)
                {
                    // see if the program is licensed          
                    bool blnLicensed = true;
                    foreach (HgProgram prog in prod.Programs.Values) {
                    }
                    if (blnLicensed)
                    {
                        returnProduct = prod.Name;
                        this.SetTrial();

                        if (this.PersistLicense())
                        {
                            this.SaveLicense();
                        }
                        break;
                    }
                }
            }
               
            // give the program(s) are expired return empty string often due to the initial trial program being done
            if (this.IsTrialExpired()) return string.Empty;

            // Here returnProduct is a stored trial's product, the product picked for a new trial,
            // or empty when nothing applied.
            return returnProduct;
        }

        /// <summary>
        /// Assigns or returns license code used to determine if product is licensed.
        /// </summary>
        /// <param name="value">License code to be assigned to product.</param>
        /// <returns>License code for product.</returns>
        public string LicenseCode { 
            // Format Id + mcstrSep1 + users + mcstrSep2 + base code; the exact value "hacked"
            // makes IsBlocked true.
            get;
            set;
        }

        /// <summary>
        /// Assigns or returns third party license text.
        /// </summary>
        /// <param name="value">Third party license text.</param>
        /// <returns>Information identifying who the license is licensed to.</returns>
        public string LicensedTo { 
            get;
            set;
        }

        /// <summary>
        /// Set by the Program setter, the Product setter and InterpretLicenseCode; it is part of
        /// the hashed input, so it must be right before ComputeBaseCode runs.
        /// </summary>
        public string ProductId { 
            get;
            set;
        }

        /// <summary>
        /// Contains a text description of the license error, if any.
        /// </summary>
        /// <returns>Text description of license error, if any.</returns>
        public string ErrorString { 
            // Set to "Trial expired" or mcstrInvalidLicense by the checks and never cleared, so it
            // may still hold a message from an earlier check.
            get;
            set;
        }

        /// <summary>
        /// Returns number of user licenses.
        /// </summary>
        /// <returns>Number of user licenses.</returns>
        public int MaxUsers { 
            get;
            set;
        }

        /// <summary>
        /// Returns program name.
        /// </summary>
        /// <returns>Program name.</returns>
        private string _program;
        /// <summary>
        /// A non-empty value must be a key of the programs table: any other name makes the cast
        /// give null and the next lines throw a NullReferenceException. A valid name also sets
        /// ProductId and Product from the program's TrialProduct.
        /// </summary>
        public string Program { 
            get 
            {
                return _program;
            }
            set
            {
                _program = value;
                // Null or empty clears the program without touching Product or ProductId.
                if (value == null || value == "")
                {
                    return;
                }
                HgProgram prog = (HgProgram)(this.programs[_program]);
                Product prod = (Product)(products[prog.TrialProduct]);
                this.ProductId = prod.Id;
                this.Product = prod.Name;
            }
        }

        private string _product;
        /// <summary>
        /// When no name is stored but ProductId is, the getter finds the product with that Id and
        /// caches its name; every Id in the table is distinct, so at most one matches.
        /// </summary>
        public string Product
        {
            get 
            {
                if (this._product == null || this._product.Length == 0)
                {
                    if (this.ProductId != null && this.ProductId.Length > 0)
                    {
                        foreach (Product prod in products.Values)
                        {
                            if (prod.Id == this.ProductId)
                            {
                                this._product = prod.Name;
                            }
                        }
                    }
                }
                return this._product; 
            }
            // The value must be a product name key, otherwise prod is null and reading prod.Id
            // throws; a valid name also resets ProductId to that product's Id.
            set {
                Product prod = (Product)(products[value]);
                this.ProductId = prod.Id;
                this._product = value; 
            }
        }

        /// <summary>
        /// Returns true if the license code is valid.
        /// </summary>
        /// <returns>True if the license code is valid.</returns> 
        private bool IsValid()
        {
            return InterpretLicenseCode();
        }
        /// <summary>
        /// Reads the date after the prefix as yy-MM-dd: characters 0–1 give the year as 2000 plus
        /// yy, 3–4 the month, 6–7 the day. A trial counts as expired only after its end day, since
        /// a date equal to today compares as 0.
        /// </summary>
        private bool IsTrialExpired()
        {
            bool blnIsTrialExpired = false;
            if (this.IsTrial())
            {
                string strTrial = this.LicensedTo.Substring(mcstrTrialUntil.Length);
                byte yy = byte.Parse(strTrial.Substring(0, 2));
                byte mm = byte.Parse(strTrial.Substring(3, 2));
                byte dd = byte.Parse(strTrial.Substring(6, 2));
                System.DateTime dtDate = new DateTime(2000 + yy, mm, dd);
                blnIsTrialExpired = System.DateTime.Compare(dtDate, System.DateTime.Today) < 0;
                if (blnIsTrialExpired) ErrorString = "Trial expired";
            }
            return blnIsTrialExpired;
        }
        /// <summary>
        /// LicensedTo must be strictly longer than the prefix, so the bare prefix with no date is
        /// not a trial.
        /// </summary>
        private bool IsTrial()
        {
            if (this.LicensedTo == null)
            {
                return false;
            }
            return ((this.LicensedTo.Length > mcstrTrialUntil.Length) && (this.LicensedTo.Substring(0, mcstrTrialUntil.Length) == mcstrTrialUntil));
        }
        private bool IsBlocked()
        {
            // Only the exact, case-sensitive code "hacked" blocks; a null code falls to default
            // and is not blocked.
            switch(this.LicenseCode){
	            case "hacked" :
		            return true;
                default :
                    return false;
            }
        }

        /// <summary>
        /// Assigns the Licensed to and the license code to the product
        /// </summary>
        /// <param name="licensedTo">Licensed To Field</param>
        /// <param name="licenseCode">License Code Field</param>
        /// <returns>True on success.</returns>
        public bool SetLicense(string licensedTo, string licenseCode)
        {
            // The fields are overwritten before validation, so a rejected code still leaves the
            // new LicensedTo and LicenseCode on the instance. On success InterpretLicenseCode has
            // also set ProductId and MaxUsers from the code, and the license is saved under the
            // current Product name.
            this.LicensedTo = licensedTo;
            this.LicenseCode = licenseCode;
            if (InterpretLicenseCode())
            {
                if (this.PersistLicense())
                {
                    this.SaveLicense();
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Gives the current program a one-user trial of its TrialProduct and builds a matching
        /// code. If a folder named ProductBrireRenName exists under the user's Personal folder, the
        /// end date is yesterday, so the trial is already expired; otherwise it ends
        /// mclngDaysFreeTrial days from today.
        /// </summary>
        private void SetTrial()
        {
            this.Product = GetTrialProduct(this.Program);

            if (!string.IsNullOrEmpty(this.Product))
            {
                string _strBrirerenFolder = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), License.ProductBrireRenName);
                if (Directory.Exists(_strBrirerenFolder))
                {
                    // yesterday
                    this.LicensedTo = mcstrTrialUntil
                        + DateTime.Today.AddDays(-1).ToString("yy-MM-dd");
                }
                else
                {
                    this.LicensedTo = mcstrTrialUntil
                        + DateTime.Today.AddDays(mclngDaysFreeTrial).ToString("yy-MM-dd");
                }

                // Order matters: MaxUsers and Product, which sets ProductId, must be in place
                // before ComputeBaseCode, and the base code must exist before AssembleLicenseCode.
                this.MaxUsers = mclngMaxUsersDefault;
                this.mstrBaseCode = this.ComputeBaseCode();
                this.AssembleLicenseCode();
            }
        }

        /// <summary>
        /// Creates a base license code by hashing the License and LicensedTo Information with the MD5 algorithm. 
        /// Returns a 24-character Base64 string ending 
        /// in "==" using the MD5 algorithm. 
        /// </summary>
        /// <returns>24-character Base64 string ending in "==".</returns> 
        public string ComputeBaseCode()
        {
            // The input is a plain concatenation, e.g. LicensedTo "A", ProductId "HGVS" and
            // MaxUsers 1 hash the text "AHGVS1"; a null LicensedTo or ProductId adds nothing to
            // it.
            UTF8Encoding UTF8 = new UTF8Encoding();
            byte[] data = UTF8.GetBytes(this.LicensedTo + this.ProductId + this.MaxUsers.ToString());

            MD5CryptoServiceProvider MD5 = new MD5CryptoServiceProvider();
            byte[] hash = MD5.ComputeHash(data);
            return Convert.ToBase64String(hash);
        }

        private void AssembleLicenseCode()
        {
            // Example: ProductId "HGVS" with MaxUsers 1 gives "HGVS" + mcstrSep1 + "1" + mcstrSep2
            // + the 24-character base code.
            this.LicenseCode = this.ProductId + mcstrSep1 + this.MaxUsers.ToString() + mcstrSep2 + this.mstrBaseCode;
        }

        /// <summary>
        /// Accepts a code only if recomputing the base code from the code's own ProductId and user
        /// count plus the current LicensedTo reproduces the text after mcstrSep2, which binds each
        /// code to its LicensedTo text. ProductId and MaxUsers are overwritten before the
        /// comparison, even on failure, and a non-numeric user count makes int.Parse throw
        /// FormatException.
        /// </summary>
        private bool InterpretLicenseCode()
        {
            if (!this.LicenseCode.Contains(mcstrSep1))
            {
                this.ErrorString = mcstrInvalidLicense;
                return false;
            }
            if (!this.LicenseCode.Contains(mcstrSep2))
            {
                this.ErrorString = mcstrInvalidLicense;
                return false;
            }
            string[] s1;
            string[] src = this.LicenseCode.Split(new string[] { mcstrSep1 }, System.StringSplitOptions.None);

            this.ProductId = src[0];
            s1 = src[1].Split(new string[] { mcstrSep2 }, System.StringSplitOptions.None);
            this.MaxUsers = int.Parse(s1[0]);
            string strTestCode = this.ComputeBaseCode();

            if (strTestCode == s1[1])
            {
                return true;
            }
            else
            {
                this.ErrorString = mcstrInvalidLicense;
                return false;
            }
        }

        /// <summary>
        /// The helper replaces an existing entry stored under Product's name or appends a new one.
        /// </summary>
        private void SaveLicense()
        {
            if (this.PersistLicense())
            {
                this.mLicenseXmlHelper.SaveLicense(this.Product, this.LicensedTo, this.LicenseCode);
            }
        }

        /// <summary>
        /// A program name missing from the programs table gives an empty string.
        /// </summary>
        private string GetTrialProduct(string program)
        {
            HgProgram prog = (HgProgram)programs[program];
            if (prog == null)
            {
                return "";
            }
            return prog.TrialProduct;
        }

        /// <summary>
        /// Puts the text between the first strBegin and the next strEnd after it into [0], and the
        /// text after that strEnd into [1]. Example: begin "&lt;", end "&gt;", source "x&lt;5&gt;y"
        /// gives "5" and "y". Without strBegin, [0] is empty and [1] is the whole source; without
        /// strEnd after it, both stay empty.
        /// </summary>
        private string[] GetStringInBetween(string strBegin,
                                      string strEnd,
                                      string strSource,
                                      bool includeBegin,
                                      bool includeEnd)
        {
            string[] result = { "", "" };
            int iIndexOfBegin = strSource.IndexOf(strBegin);
            if (iIndexOfBegin != -1)
            {
                // include the Begin string if desired
                if (includeBegin)
                    iIndexOfBegin -= strBegin.Length;

                // Drops everything up to and including strBegin, unless includeBegin moved the
                // index back so that it is kept.
                strSource = strSource.Substring(iIndexOfBegin + strBegin.Length);

                int iEnd = strSource.IndexOf(strEnd);
                if (iEnd != -1)
                {
                    // include the End string if desired
                    if (includeEnd)
                        iEnd += strEnd.Length;

                    result[0] = strSource.Substring(0, iEnd);
                    // advance beyond this segment
                    if (iEnd + strEnd.Length < strSource.Length)
                    {
                        // [1] stays empty when strEnd closes the source.
                        result[1] = strSource.Substring(iEnd + strEnd.Length);
                    }
                }
            }
            else
            {
                result[1] = strSource;
            }
            return result;
        }
    }
}
