-- The OpenCart tables that part 013 reads and writes (prefix oc_). product_option has both names
-- of its value column: "value" (2.x-4.x) and "option_value" (the other versions).
CREATE TABLE IF NOT EXISTS oc_language (language_id INT AUTO_INCREMENT PRIMARY KEY, name VARCHAR(32) NOT NULL DEFAULT '',
  code VARCHAR(5) NOT NULL DEFAULT '');
CREATE TABLE IF NOT EXISTS oc_product (product_id INT AUTO_INCREMENT PRIMARY KEY, model VARCHAR(64) NOT NULL DEFAULT '',
  quantity INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS `oc_option` (option_id INT AUTO_INCREMENT PRIMARY KEY, type VARCHAR(32) NOT NULL DEFAULT '',
  sort_order INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS oc_option_description (option_id INT NOT NULL, language_id INT NOT NULL,
  name VARCHAR(128) NOT NULL DEFAULT '', PRIMARY KEY (option_id, language_id));
CREATE TABLE IF NOT EXISTS oc_option_value (option_value_id INT AUTO_INCREMENT PRIMARY KEY, option_id INT NOT NULL,
  image VARCHAR(255) NOT NULL DEFAULT '', sort_order INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS oc_option_value_description (option_value_id INT NOT NULL, language_id INT NOT NULL,
  option_id INT NOT NULL, name VARCHAR(128) NOT NULL DEFAULT '', PRIMARY KEY (option_value_id, language_id));
CREATE TABLE IF NOT EXISTS oc_product_option (product_option_id INT AUTO_INCREMENT PRIMARY KEY, product_id INT NOT NULL,
  option_id INT NOT NULL DEFAULT 0, value TEXT, option_value TEXT, required TINYINT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS oc_product_option_value (product_option_value_id INT AUTO_INCREMENT PRIMARY KEY,
  product_option_id INT NOT NULL DEFAULT 0, product_id INT NOT NULL DEFAULT 0, option_id INT NOT NULL DEFAULT 0,
  option_value_id INT NOT NULL DEFAULT 0, quantity INT NOT NULL DEFAULT 0, subtract TINYINT NOT NULL DEFAULT 0,
  price DECIMAL(15,4) NOT NULL DEFAULT 0, price_prefix VARCHAR(1) NOT NULL DEFAULT '', points INT NOT NULL DEFAULT 0,
  points_prefix VARCHAR(1) NOT NULL DEFAULT '', weight DECIMAL(15,8) NOT NULL DEFAULT 0,
  weight_prefix VARCHAR(1) NOT NULL DEFAULT '', image VARCHAR(255) NOT NULL DEFAULT '', sort_order INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS oc_product_option_value_description (product_option_value_id INT NOT NULL,
  language_id INT NOT NULL, product_id INT NOT NULL, name VARCHAR(255) NOT NULL DEFAULT '');
