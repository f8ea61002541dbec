-- The DTA access-control database (DSN GACDTA): the sale point's DTA settings, the catalogues
-- imported per company, and the fixed attribute values of their products.
CREATE TABLE DTAConfig (
  ShortName text, UserName text, Password text, BaseServiceURL text,
  EncodingMode integer NOT NULL DEFAULT 0, PointOfSaleName text, WorkingClient text,
  UseOCC boolean NOT NULL DEFAULT false, IsProPOS boolean NOT NULL DEFAULT false
);
CREATE TABLE ContractorCatalogue (
  CompanyCode text NOT NULL, ContractorId text, CatalogId text NOT NULL, Name text,
  SaleEnabled boolean NOT NULL DEFAULT false, CatalogVersion text,
  PRIMARY KEY (CompanyCode, CatalogId)
);
CREATE TABLE TicketAttributes (
  CatalogId text NOT NULL, ProductId text NOT NULL, AttrKey text NOT NULL,
  ConsumerCategoryId text NOT NULL DEFAULT '', PriceCategoryId text NOT NULL DEFAULT '',
  AttributeTypeId text, StrValue text, AttrType integer,
  PRIMARY KEY (CatalogId, ProductId, AttrKey, ConsumerCategoryId, PriceCategoryId)
);
