-- Items (qualities) of M_Item, per company (Company_Id from the session).
CREATE TABLE M_Item (
  Item_Id INT AUTO_INCREMENT PRIMARY KEY, Item_Name VARCHAR(200), Item_Code VARCHAR(50), Item_Group_Id INT,
  Item_Group_Id1 INT, Item_Group_Id2 INT, Item_Group_Id3 INT, Unit_Id INT, Gst DECIMAL(18,3), CESS DECIMAL(18,3),
  HSN_No VARCHAR(50), Opn_Bal DECIMAL(18,3), Opn_Bal1 DECIMAL(18,3), Unit_Id1 INT, Opn_Rate DECIMAL(18,3),
  Rate_Formula VARCHAR(200), Rate_Per VARCHAR(50), Purchase_Rate DECIMAL(18,3), MRP DECIMAL(18,3), Sale_Rate DECIMAL(18,3),
  Minimum_Level DECIMAL(18,3), Maximum_Level DECIMAL(18,3), Sale_Purchase INT, Packing VARCHAR(200), Remarks VARCHAR(500),
  Remarks1 VARCHAR(500), Remarks2 VARCHAR(500), Remarks3 VARCHAR(500), Batch_Id INT, Company_Id INT, UQC VARCHAR(50),
  Item_Type INT, Sale_Gross_Rate DECIMAL(18,3), Cut DECIMAL(18,3), Is_Active TINYINT(1) DEFAULT 1);
-- An item's GST rates, each in force from its From_Date. _Dt_Detail columns in order: From_Date, Gst, CESS.
CREATE TABLE M_Item_GST (Id INT AUTO_INCREMENT PRIMARY KEY, Item_Id INT, From_Date DATETIME, Gst DECIMAL(18,3), CESS DECIMAL(18,3));

DELIMITER $$
CREATE PROCEDURE M_Item_GST_Save(p_Item_Id INT, p_Dt_Detail LONGTEXT)
BEGIN
  DELETE FROM M_Item_GST WHERE Item_Id = p_Item_Id;
  INSERT INTO M_Item_GST (Item_Id, From_Date, Gst, CESS) SELECT p_Item_Id, d.* FROM JSON_TABLE(IFNULL(p_Dt_Detail, '[]'), '$[*]'
    COLUMNS (From_Date DATETIME PATH '$[0]', Gst DECIMAL(18,3) PATH '$[1]', CESS DECIMAL(18,3) PATH '$[2]')) d;
END$$
CREATE PROCEDURE M_Item_Insert(INOUT p_RetVal BIGINT, p_Item_Name VARCHAR(200), p_Item_Code VARCHAR(50), p_Item_Group_Id INT,
  p_Item_Group_Id1 INT, p_Item_Group_Id2 INT, p_Item_Group_Id3 INT, p_Unit_Id INT, p_Gst DECIMAL(18,3), p_CESS DECIMAL(18,3),
  p_HSN_No VARCHAR(50), p_Opn_Bal DECIMAL(18,3), p_Opn_Bal1 DECIMAL(18,3), p_Unit_Id1 INT, p_Opn_Rate DECIMAL(18,3),
  p_Rate_Formula VARCHAR(200), p_Rate_Per VARCHAR(50), p_Purchase_Rate DECIMAL(18,3), p_MRP DECIMAL(18,3),
  p_Sale_Rate DECIMAL(18,3), p_Minimum_Level DECIMAL(18,3), p_Maximum_Level DECIMAL(18,3), p_Sale_Purchase INT,
  p_Packing VARCHAR(200), p_Remarks VARCHAR(500), p_Remarks1 VARCHAR(500), p_Remarks2 VARCHAR(500), p_Remarks3 VARCHAR(500),
  p_Batch_Id INT, p_Company_Id INT, p_UQC VARCHAR(50), p_Item_Type INT, p_Sale_Gross_Rate DECIMAL(18,3), p_Cut DECIMAL(18,3),
  p_Dt_Detail LONGTEXT, p_Is_Active TINYINT(1))
BEGIN
  INSERT INTO M_Item (Item_Name, Item_Code, Item_Group_Id, Item_Group_Id1, Item_Group_Id2, Item_Group_Id3, Unit_Id, Gst, CESS,
    HSN_No, Opn_Bal, Opn_Bal1, Unit_Id1, Opn_Rate, Rate_Formula, Rate_Per, Purchase_Rate, MRP, Sale_Rate, Minimum_Level,
    Maximum_Level, Sale_Purchase, Packing, Remarks, Remarks1, Remarks2, Remarks3, Batch_Id, Company_Id, UQC, Item_Type,
    Sale_Gross_Rate, Cut, Is_Active)
  VALUES (p_Item_Name, p_Item_Code, p_Item_Group_Id, p_Item_Group_Id1, p_Item_Group_Id2, p_Item_Group_Id3, p_Unit_Id, p_Gst,
    p_CESS, p_HSN_No, p_Opn_Bal, p_Opn_Bal1, p_Unit_Id1, p_Opn_Rate, p_Rate_Formula, p_Rate_Per, p_Purchase_Rate, p_MRP,
    p_Sale_Rate, p_Minimum_Level, p_Maximum_Level, p_Sale_Purchase, p_Packing, p_Remarks, p_Remarks1, p_Remarks2, p_Remarks3,
    p_Batch_Id, p_Company_Id, p_UQC, p_Item_Type, p_Sale_Gross_Rate, p_Cut, p_Is_Active);
  SET p_RetVal = LAST_INSERT_ID();
  CALL M_Item_GST_Save(p_RetVal, p_Dt_Detail);
END$$
CREATE PROCEDURE M_Item_Update(INOUT p_RetVal BIGINT, p_Item_Id INT, p_Item_Name VARCHAR(200), p_Item_Code VARCHAR(50),
  p_Item_Group_Id INT, p_Item_Group_Id1 INT, p_Item_Group_Id2 INT, p_Item_Group_Id3 INT, p_Unit_Id INT, p_Gst DECIMAL(18,3),
  p_CESS DECIMAL(18,3), p_HSN_No VARCHAR(50), p_Opn_Bal DECIMAL(18,3), p_Opn_Bal1 DECIMAL(18,3), p_Unit_Id1 INT,
  p_Opn_Rate DECIMAL(18,3), p_Rate_Formula VARCHAR(200), p_Rate_Per VARCHAR(50), p_Purchase_Rate DECIMAL(18,3),
  p_MRP DECIMAL(18,3), p_Sale_Rate DECIMAL(18,3), p_Minimum_Level DECIMAL(18,3), p_Maximum_Level DECIMAL(18,3),
  p_Sale_Purchase INT, p_Packing VARCHAR(200), p_Remarks VARCHAR(500), p_Remarks1 VARCHAR(500), p_Remarks2 VARCHAR(500),
  p_Remarks3 VARCHAR(500), p_Batch_Id INT, p_Company_Id INT, p_UQC VARCHAR(50), p_Item_Type INT,
  p_Sale_Gross_Rate DECIMAL(18,3), p_Cut DECIMAL(18,3), p_Dt_Detail LONGTEXT, p_Is_Active TINYINT(1))
BEGIN
  UPDATE M_Item SET Item_Name = p_Item_Name, Item_Code = p_Item_Code, Item_Group_Id = p_Item_Group_Id,
    Item_Group_Id1 = p_Item_Group_Id1, Item_Group_Id2 = p_Item_Group_Id2, Item_Group_Id3 = p_Item_Group_Id3,
    Unit_Id = p_Unit_Id, Gst = p_Gst, CESS = p_CESS, HSN_No = p_HSN_No, Opn_Bal = p_Opn_Bal, Opn_Bal1 = p_Opn_Bal1,
    Unit_Id1 = p_Unit_Id1, Opn_Rate = p_Opn_Rate, Rate_Formula = p_Rate_Formula, Rate_Per = p_Rate_Per,
    Purchase_Rate = p_Purchase_Rate, MRP = p_MRP, Sale_Rate = p_Sale_Rate, Minimum_Level = p_Minimum_Level,
    Maximum_Level = p_Maximum_Level, Sale_Purchase = p_Sale_Purchase, Packing = p_Packing, Remarks = p_Remarks,
    Remarks1 = p_Remarks1, Remarks2 = p_Remarks2, Remarks3 = p_Remarks3, Batch_Id = p_Batch_Id, Company_Id = p_Company_Id,
    UQC = p_UQC, Item_Type = p_Item_Type, Sale_Gross_Rate = p_Sale_Gross_Rate, Cut = p_Cut, Is_Active = p_Is_Active
  WHERE Item_Id = p_Item_Id;
  SET p_RetVal = IF(EXISTS (SELECT 1 FROM M_Item WHERE Item_Id = p_Item_Id), p_Item_Id, 0);
  IF p_RetVal > 0 THEN CALL M_Item_GST_Save(p_Item_Id, p_Dt_Detail); END IF;
END$$
CREATE PROCEDURE M_Item_Delete(INOUT p_RetVal BIGINT, p_Item_Id INT)
BEGIN
  DELETE FROM M_Item WHERE Item_Id = p_Item_Id;
  SET p_RetVal = ROW_COUNT();
  DELETE FROM M_Item_GST WHERE Item_Id = p_Item_Id;
END$$
-- _Dt_Detail columns in order: Item_Name, Item_Code, Item_Group_Id, Unit_Id, HSN_No, Gst, Purchase_Rate, Sale_Rate.
CREATE PROCEDURE M_Item_Multy_Insert(INOUT p_RetVal BIGINT, p_Comp_Id INT, p_YEARID INT, p_Dt_Detail LONGTEXT)
BEGIN
  INSERT INTO M_Item (Item_Name, Item_Code, Item_Group_Id, Unit_Id, HSN_No, Gst, Purchase_Rate, Sale_Rate, Company_Id)
  SELECT d.*, p_Comp_Id FROM JSON_TABLE(p_Dt_Detail, '$[*]' COLUMNS (Item_Name VARCHAR(200) PATH '$[0]',
    Item_Code VARCHAR(50) PATH '$[1]', Item_Group_Id INT PATH '$[2]', Unit_Id INT PATH '$[3]', HSN_No VARCHAR(50) PATH '$[4]',
    Gst DECIMAL(18,3) PATH '$[5]', Purchase_Rate DECIMAL(18,3) PATH '$[6]', Sale_Rate DECIMAL(18,3) PATH '$[7]')) d;
  SET p_RetVal = ROW_COUNT();
END$$
-- _Dt_Detail columns in order: Item_Id, then those of M_Item_Multy_Insert; only the company's items change.
CREATE PROCEDURE M_Item_Multy_Update(INOUT p_RetVal BIGINT, p_Dt_Detail LONGTEXT, p_Comp_Id INT)
BEGIN
  UPDATE M_Item i JOIN JSON_TABLE(p_Dt_Detail, '$[*]' COLUMNS (Item_Id INT PATH '$[0]', Item_Name VARCHAR(200) PATH '$[1]',
    Item_Code VARCHAR(50) PATH '$[2]', Item_Group_Id INT PATH '$[3]', Unit_Id INT PATH '$[4]', HSN_No VARCHAR(50) PATH '$[5]',
    Gst DECIMAL(18,3) PATH '$[6]', Purchase_Rate DECIMAL(18,3) PATH '$[7]', Sale_Rate DECIMAL(18,3) PATH '$[8]')) d
    ON i.Item_Id = d.Item_Id AND i.Company_Id = p_Comp_Id
  SET i.Item_Name = d.Item_Name, i.Item_Code = d.Item_Code, i.Item_Group_Id = d.Item_Group_Id, i.Unit_Id = d.Unit_Id,
    i.HSN_No = d.HSN_No, i.Gst = d.Gst, i.Purchase_Rate = d.Purchase_Rate, i.Sale_Rate = d.Sale_Rate;
  SET p_RetVal = ROW_COUNT();
END$$
CREATE PROCEDURE M_Item_GetData(p_SearchParam TEXT, p_CompId INT)
  EXECUTE IMMEDIATE CONCAT('SELECT M_Item.*, M_Item_Group.Item_Group_Name, M_Unit.Unit_Name FROM M_Item
    LEFT JOIN M_Item_Group ON M_Item_Group.Item_Group_Id = M_Item.Item_Group_Id LEFT JOIN M_Unit ON M_Unit.Unit_Id = M_Item.Unit_Id
    WHERE M_Item.Company_Id = ? ', IFNULL(p_SearchParam, '')) USING p_CompId$$
-- The M_Item_GST line in force for the item on the date: its latest from that date or before.
CREATE FUNCTION M_Item_GST_On(p_Item_Id INT, p_Date DATETIME) RETURNS INT READS SQL DATA
  RETURN (SELECT Id FROM M_Item_GST WHERE Item_Id = p_Item_Id AND From_Date <= p_Date ORDER BY From_Date DESC LIMIT 1)$$
-- The GST in force, else the item's own Gst.
CREATE PROCEDURE M_Item_GSTRATE_GetData(p_Item_Id INT, p_Date DATETIME)
  SELECT i.Item_Id, g.From_Date, IFNULL(g.Gst, i.Gst) Gst, IFNULL(g.CESS, i.CESS) CESS FROM M_Item i
  LEFT JOIN M_Item_GST g ON g.Id = M_Item_GST_On(i.Item_Id, p_Date) WHERE i.Item_Id = p_Item_Id$$
CREATE PROCEDURE Get_RateFormula(p_QualityId INT, p_GstDate DATETIME)
  SELECT i.Item_Id, i.Rate_Formula, i.Rate_Per, i.Cut, IFNULL(g.Gst, i.Gst) Gst, IFNULL(g.CESS, i.CESS) CESS FROM M_Item i
  LEFT JOIN M_Item_GST g ON g.Id = M_Item_GST_On(i.Item_Id, p_GstDate) WHERE i.Item_Id = p_QualityId$$
-- The company's stock for the popups: QTY of lines of PURCHASE... books, less SALE... books' (Rpt_Out), of the quality,
-- location, colour, size and design (0: any), leaving out line p_D_VNO (the one being edited).
CREATE FUNCTION POPup_Stock(p_CompId INT, p_QualityId INT, p_LocationId INT, p_ColorId INT, p_SizeId INT, p_DesignId INT,
  p_D_VNO INT) RETURNS DECIMAL(18,3) READS SQL DATA
  RETURN (SELECT IFNULL(SUM(IF(Rpt_Out(b.Book_Type), -d.QTY, d.QTY)), 0) FROM D_Trans d JOIN M_Trans m ON m.VNO = d.TRANVNO
    JOIN Book_Setting b ON b.BOOKVNO = m.BOOKVNO WHERE Rpt_Out(b.Book_Type) IS NOT NULL AND m.COMPCODE = p_CompId
    AND IFNULL(p_QualityId, 0) IN (0, d.QUALVNO) AND IFNULL(p_LocationId, 0) IN (0, m.LOCATVNO)
    AND IFNULL(p_ColorId, 0) IN (0, d.COLOVNO) AND IFNULL(p_SizeId, 0) IN (0, d.SIZEVNO)
    AND IFNULL(p_DesignId, 0) IN (0, d.DESIGNVNO) AND d.D_VNO <> IFNULL(p_D_VNO, 0))$$
-- The company's items with the GST on p_GstDate and the stock: opening plus POPup_Stock at the location, colour and size.
-- QualityId, BOOKVNO unused.
CREATE PROCEDURE POPup_Quality(p_SearchParam TEXT, p_CompId INT, p_QualityId INT, p_LocationId INT, p_ColorId INT,
  p_SizeId INT, p_D_VNO INT, p_BOOKVNO INT, p_GstDate DATETIME)
  EXECUTE IMMEDIATE CONCAT('SELECT i.Item_Id, i.Item_Name, i.Item_Code, i.HSN_No, u.Unit_Name, i.Purchase_Rate, i.Sale_Rate,
    IFNULL(g.Gst, i.Gst) Gst, IFNULL(g.CESS, i.CESS) CESS, IFNULL(i.Opn_Bal, 0) + POPup_Stock(?, i.Item_Id, ?, ?, ?, 0, ?) Stock
    FROM M_Item i LEFT JOIN M_Unit u ON u.Unit_Id = i.Unit_Id LEFT JOIN M_Item_GST g ON g.Id = M_Item_GST_On(i.Item_Id, ?)
    WHERE i.Company_Id = ? ', IFNULL(p_SearchParam, ''))
  USING p_CompId, p_LocationId, p_ColorId, p_SizeId, p_D_VNO, p_GstDate, p_CompId$$
CREATE PROCEDURE POPup_QualityGROUP(p_SearchParam TEXT)
  EXECUTE IMMEDIATE CONCAT('SELECT Item_Group_Id, Item_Group_Name FROM M_Item_Group WHERE 1=1 ', IFNULL(p_SearchParam, ''))$$
DELIMITER ;
